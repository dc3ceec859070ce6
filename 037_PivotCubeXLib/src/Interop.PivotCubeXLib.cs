/*
 * Lets .NET code read and set properties on objects of a COM component through dual interfaces
 * declared here. None of these interfaces has a managed implementation. Every accessor is marked
 * InternalCall with runtime code type, so the CLR forwards each call through the COM object's
 * vtable. Strings cross the boundary as BSTRs and object results as COM interface pointers. The
 * two collection interfaces, IMeasures and IMapDimensionsCollection, hand out their item
 * interfaces from an indexer and from get_Add, so callers reach IMeasureItem and
 * IMapDimensionCollectionItem through them.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;

namespace PivotCubeXLib {
	// Metadata for referenced types

	[ComImport, Guid("1DA39A8A-D7A7-4E53-B8C7-153DAA4A3A4B"), TypeLibType((short)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual))]
	public interface IMMeasure {
		/// <summary>
		/// IMeasure is bound by its Guid, which must equal the interface ID the COM object accepts
		/// in QueryInterface, or casting a COM object to it throws InvalidCastException. With no
		/// InterfaceType attribute, a ComImport interface is treated as dual and called through the
		/// vtable. The accessor order here must therefore match the native layout slot for slot: a
		/// getter then a setter per property, in declaration order. ViewsCount has only a getter,
		/// so it takes a single slot.
		/// </summary>
		[DispId(201)] int ViewsCount { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] get; }
		/// <summary>
		/// VisualIndex and RealIndex are plain ints with no range enforced on the managed side;
		/// whatever values the setter accepts is decided by the COM object.
		/// </summary>
		[DispId(202)] int VisualIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] set; }
		[DispId(203)] int RealIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)] set; }
		/// <summary>
		/// The marshaller copies the returned BSTR into a managed string and frees the native one.
		/// For the setter it allocates a BSTR from the managed string for the duration of the call,
		/// and a null string goes across as a null BSTR.
		/// </summary>
		[DispId(204)] string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)] set; }
		[DispId(205)] string FieldName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(205)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(205)] set; }
		/// <summary>
		/// Unmarked bool in a COM interface marshals as VARIANT_BOOL, where true is -1 and false is
		/// 0, so the native side sees that form rather than a one-byte value.
		/// </summary>
		[DispId(206)] bool Visible { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(206)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(206)] set; }
		[DispId(207)] bool Value { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(207)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(207)] set; }
		[DispId(208)] bool RowPercent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(208)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(208)] set; }
		[DispId(209)] bool ColumnPercent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(209)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(209)] set; }
		[DispId(210)] bool Rank { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(210)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(210)] set; }
		/// <summary>
		/// The two R-prefixed doubles at DispIds 211 and 212 sit beside the R-prefixed filter types
		/// at 213 and 214. The C-prefixed group at 218 to 221 repeats the same four shapes in the
		/// same order.
		/// </summary>
		[DispId(211)] double LowRFilterValue { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(211)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(211)] set; }
		[DispId(212)] double TopRFilterValue { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(212)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(212)] set; }
		/// <summary>
		/// TxMeasureFilterType is defined outside this file and marshals as its underlying integer
		/// type, so changing that type's base type would change what crosses the call.
		/// </summary>
		[DispId(213)] TxMeasureFilterType LowRFilterType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(213)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(213)] set; }
		[DispId(214)] TxMeasureFilterType TopRFilterType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(214)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(214)] set; }
		[DispId(215)] bool IsCalculated { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(215)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(215)] set; }
		/// <summary>
		/// CalcFormula and FormatString are plain BSTR properties; the shown code does not parse or
		/// check their contents, so their meaning is up to the COM object.
		/// </summary>
		[DispId(216)] string CalcFormula { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(216)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(216)] set; }
		[DispId(217)] string FormatString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(217)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(217)] set; }
		[DispId(218)] double LowCFilterValue { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(218)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(218)] set; }
		[DispId(219)] double TopCFilterValue { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(219)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(219)] set; }
		[DispId(220)] TxMeasureFilterType LowCFilterType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(220)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(220)] set; }
		[DispId(221)] TxMeasureFilterType TopCFilterType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(221)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(221)] set; }
		/// <summary>
		/// mType, ValueType and ValueOpCode take enums from the zCube namespace, which is also
		/// declared outside this file and marshalled by its underlying integer type.
		/// </summary>
		[DispId(222)] zCube.TMeasureType mType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(222)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(222)] set; }
		[DispId(223)] bool RankByRow { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(223)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(223)] set; }
		[DispId(224)] bool SubPrevRow { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(224)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(224)] set; }
		[DispId(225)] bool SubPrevCol { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(225)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(225)] set; }
		[DispId(226)] bool AddPrevRow { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(226)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(226)] set; }
		[DispId(227)] bool AddPrevCol { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(227)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(227)] set; }
		[DispId(228)] zCube.TMeasureViewType ValueType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(228)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(228)] set; }
		[DispId(229)] zCube.TMeasureViewOperation ValueOpCode { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(229)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(229)] set; }
		/// <summary>
		/// RunningTotalByColumn and RunningTotalByRow are the last vtable slots of IMeasure. A new
		/// member belongs at the end only if the native interface adds it there too.
		/// </summary>
		[DispId(230)] bool RunningTotalByColumn { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(230)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(230)] set; }
		[DispId(231)] bool RunningTotalByRow { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(231)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(231)] set; }
	}

	/// <summary>
	/// IMapDimensionCollectionItem is the item type that IMapDimensionsCollection returns from its
	/// indexer and from get_Add.
	/// </summary>
	[ComImport, Guid("71E8E3F1-977A-4C95-8A22-4D46D74C0DD4"), TypeLibType((short)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual))]
	public interface IMapDimensionCollectionItem {
		/// <summary>
		/// FieldName has only a getter here, while Name and DisplayName have setters. Adding a
		/// setter to FieldName would insert a vtable slot and shift every later accessor.
		/// </summary>
		[DispId(201)] string FieldName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] [return: MarshalAs(UnmanagedType.BStr)] get; }
		[DispId(202)] string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] set; }
		[DispId(203)] string DisplayName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)] set; }
		[DispId(204)] bool Expanded { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)] set; }
	}

	/// <summary>
	/// IMapDimensionsCollection and IMeasures use the same layout and the same DispIds, 201 to 205:
	/// count, indexed item, delete, clear and add-by-field-name. They differ only in the item
	/// interface they return.
	/// </summary>
	[ComImport, Guid("CDDD4C8C-7FC4-4A3C-8B1E-403FBB163D57"), TypeLibType((short)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual))]
	public interface IMapDimensionsCollection {
		[DispId(201)] int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] get; }
		/// <summary>
		/// In C# this indexer compiles to get_Item. The returned pointer is wrapped in a runtime
		/// callable wrapper, and a COM object with the same identity maps to the same wrapper on
		/// later calls.
		/// </summary>
		[DispId(202)] IMapDimensionCollectionItem this[[In] int Index] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		/// <summary>
		/// PreserveSig is not set, so a failing HRESULT from Delete is raised as a .NET exception
		/// instead of being returned. How an out-of-range Index is treated is decided by the COM
		/// object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(203)]
		void Delete([In] int Index);
		/// <summary>
		/// Clear also takes no arguments and returns nothing on the managed side; a failing HRESULT
		/// surfaces as an exception in the same way as for Delete.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(204)]
		void Clear();
		/// <summary>
		/// Add takes a FieldName argument, so it is declared as a method. The get_ prefix with
		/// SpecialName marks it as the getter of a parameterized COM property named Add. C# callers
		/// invoke get_Add(fieldName) and receive the item interface for that field.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
		[DispId(205)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IMapDimensionCollectionItem get_Add([In, MarshalAs(UnmanagedType.BStr)] string FieldName);
	}

	/// <summary>
	/// IMeaToolBar has only two vtable slots after the dual base members: the getter and setter of
	/// HideButtons, then the Options getter.
	/// </summary>
	[ComImport, TypeLibType((short)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)), Guid("BEB8D96B-B0A4-479C-8E6D-E99F872985D8")]
	public interface IMeaToolBar {
		[DispId(201)] bool HideButtons { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] set; }
		/// <summary>
		/// IOptions is declared outside this file. The pointer comes back as a COM interface
		/// marshalled into a wrapper, and no setter exists, so callers change options through the
		/// returned object rather than by replacing it.
		/// </summary>
		[DispId(202)] IOptions Options { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] [return: MarshalAs(UnmanagedType.Interface)] get; }
	}

	/// <summary>
	/// IMeasureItem is the item type that IMeasures returns, and it is bound by its own Guid in the
	/// same way as the other interfaces.
	/// </summary>
	[ComImport, Guid("11E1E6BE-9C71-4008-BE2B-6880692EE33C"), TypeLibType((short)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual))]
	public interface IMeasureItem {
		/// <summary>
		/// FieldName is getter-only, which matches the collection's get_Add taking the field name
		/// at creation time. The other properties here have setters.
		/// </summary>
		[DispId(201)] string FieldName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] [return: MarshalAs(UnmanagedType.BStr)] get; }
		[DispId(202)] string AliasName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] set; }
		/// <summary>
		/// TxDataType and TxCalcType are enums declared outside this file and cross the call as
		/// their underlying integer values.
		/// </summary>
		[DispId(203)] TxDataType DataType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)] set; }
		[DispId(204)] TxCalcType CalcType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)] set; }
		[DispId(205)] string DisplayName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(205)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(205)] set; }
		[DispId(206)] string FormatString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(206)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In][param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(206)] set; }
	}

	/// <summary>
	/// IMeasures mirrors IMapDimensionsCollection slot for slot, so the same rules apply: keep
	/// member order, and expect exceptions from failing HRESULTs.
	/// </summary>
	[ComImport, Guid("2D423AF8-9035-465E-BE66-542CEEB4A0C9"), TypeLibType((short)(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual))]
	public interface IMeasures {
		[DispId(201)] int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(201)] get; }
		[DispId(202)] IMeasureItem this[[In] int Index] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(202)] [return: MarshalAs(UnmanagedType.Interface)] get; }
		/// <summary>
		/// Here the MethodImpl and DispId attributes are combined on one line, which leaves the
		/// vtable layout unchanged; only member order affects slot positions.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(203)]
		void Delete([In] int Index);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(204)]
		void Clear();
		/// <summary>
		/// get_Add is the only member shown that returns an IMeasureItem for a given FieldName.
		/// What it does with a field name that is empty or already present is decided by the COM
		/// object.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
		[DispId(205)]
		[return: MarshalAs(UnmanagedType.Interface)]
		IMeasureItem get_Add([In, MarshalAs(UnmanagedType.BStr)] string FieldName);
	}
}

/*
 * Declares the chart control's COM interface for managed callers: a Font property exposed through
 * three accessors, plus AboutBox, RefreshData and a pair of calls that set or free a PivotCubeX
 * link. ComImport with runtime-implemented methods means no managed code runs here, and each call
 * is forwarded to the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using stdole;
using PivotCubeXLib;

namespace PivotChartLib
{
  [ ComImport ]
  [ TypeLibType(0x1040) ]
  [ Guid ( "1296016E-6EFD-40B0-AE57-50ED3DFC6C21" ) ]
  public interface IPivotChartX
  {
    // Properties
    [ DispId(-512) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    [ return: MarshalAs ( UnmanagedType.Interface ) ]
    [ return: 
          ComAliasName ( "stdole.IFontDisp" ) ]
    IFontDisp get_Font () ;

    /// <summary>
    /// Shares its DispId with get_Font and set_Font, so all three reach the same member. This is
    /// the by-value put, while set_Font below passes the font by reference.
    /// </summary>
    [ DispId(-512) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void let_Font ( [ In, MarshalAs ( UnmanagedType.Interface ), ComAliasName ( "stdole.IFontDisp" ) ] IFontDisp Value ) ;

    [ DispId(-512) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void set_Font ( [ In, 
                      MarshalAs ( UnmanagedType.Interface ), 
                      ComAliasName ( "stdole.IFontDisp" ) ] 
                            ref IFontDisp Value ) ;

    // Methods
    [ DispId(-552) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void AboutBox () ;

    /// <summary>
    /// There is no PreserveSig here, so a failed HRESULT from the control surfaces as a
    /// COMException rather than as a return value.
    /// </summary>
    [ DispId(217) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void RefreshData () ;

    [ DispId(218) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void SetPivotCubeXLink ( [ In,
                                 MarshalAs ( UnmanagedType.Interface ) ]
                             PivotCubeX Value ) ;

    [ DispId(229) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void FreePivotCubeXLink () ;
  }
}

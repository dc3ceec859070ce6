/*
 * Serves as the managed face of the chart control's COM class. ComImport with the class Guid means
 * constructing it creates the COM object, and every extern method is supplied by the runtime,
 * which forwards the call to that object. It implements IPivotChartX for the property and methods,
 * and its event accessors let .NET handlers subscribe to the IPivotChartXEvents source named in
 * ComSourceInterfaces.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using stdole;
using PivotCubeXLib;

namespace PivotChartLib
{
  [ ClassInterface(ClassInterfaceType.None) ]
  [ ComSourceInterfaces(typeof(IPivotChartXEvents)) ]
  [ ComImport ]
  [ TypeLibType(0x0026) ]
  [ Guid ( "F2EB8793-8AEE-40AD-AA70-7EA2C7EE97E9" ) ]
  public class PivotChartXClass : IPivotChartX, PivotChartX, IPivotChartXEvents_Event
  {
    // Properties
    [ DispId(-512) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    [ return: MarshalAs ( UnmanagedType.Interface ) ]
    [ return: 
          ComAliasName ( "stdole.IFontDisp" ) ]
    public virtual extern IFontDisp get_Font () ;
    
    /// <summary>
    /// Uses the same DispId as get_Font and set_Font. The DispIds in this class must match those
    /// declared on IPivotChartX for the same members.
    /// </summary>
    [ DispId(-512) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    public virtual extern void let_Font ( [ In, MarshalAs ( UnmanagedType.Interface ), ComAliasName ( "stdole.IFontDisp" ) ] IFontDisp Value ) ;
    
    /// <summary>
    /// Takes the font by reference, unlike let_Font, which takes it by value; both write the same
    /// property.
    /// </summary>
    [ DispId(-512) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    public virtual extern void set_Font ( [ In, 
                                                MarshalAs ( UnmanagedType.Interface ), 
                                                ComAliasName ( "stdole.IFontDisp" ) ] 
                                                      ref IFontDisp Value ) ;
    
    // Methods
    [ DispId(-552) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    public virtual extern void AboutBox () ;
    
    /// <summary>
    /// These members are virtual extern with no managed body: calls go straight to the COM object,
    /// and a failed HRESULT becomes a COMException.
    /// </summary>
    [ DispId(217) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    public virtual extern void RefreshData () ;
    
    /// <summary>
    /// Passes the PivotCubeX to the control as a COM interface pointer.
    /// </summary>
    [ DispId(218) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    public virtual extern void SetPivotCubeXLink ( [ In,
                                                     MarshalAs ( UnmanagedType.Interface ) ] 
                                                       PivotCubeX Value ) ;
    
    /// <summary>
    /// DispId 229 matches the declaration on IPivotChartX, so calls through the interface and
    /// through the class reach the same control member.
    /// </summary>
    [ DispId(229) ] 
    [ MethodImpl ( MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    public virtual extern void FreePivotCubeXLink () ;

    /// <summary>
    /// Event accessors of IPivotChartXEvents_Event; the runtime routes them to the event provider.
    /// </summary>
    public virtual extern void add_OnActivate ( IPivotChartXEvents_OnActivateEventHandler h ) ;
    /// <summary>
    /// A remove needs a delegate equal to one that was passed to add, because matching uses
    /// delegate equality. An anonymous method written out again at the remove site may not match.
    /// </summary>
    public virtual extern void remove_OnActivate ( IPivotChartXEvents_OnActivateEventHandler h ) ;
    /// <summary>
    /// Each add subscribes one handler; adding the same handler twice makes it run twice per click
    /// until it has been removed twice.
    /// </summary>
    public virtual extern void add_OnClick ( IPivotChartXEvents_OnClickEventHandler h ) ;
    public virtual extern void remove_OnClick ( IPivotChartXEvents_OnClickEventHandler h ) ;
    public virtual extern void add_OnCreate ( IPivotChartXEvents_OnCreateEventHandler h ) ;
    public virtual extern void remove_OnCreate ( IPivotChartXEvents_OnCreateEventHandler h ) ;
    public virtual extern void add_OnDblClick ( IPivotChartXEvents_OnDblClickEventHandler h ) ;
    public virtual extern void remove_OnDblClick ( IPivotChartXEvents_OnDblClickEventHandler h ) ;
    public virtual extern void add_OnDestroy ( IPivotChartXEvents_OnDestroyEventHandler h ) ;
    public virtual extern void remove_OnDestroy ( IPivotChartXEvents_OnDestroyEventHandler h ) ;
    public virtual extern void add_OnDeactivate ( IPivotChartXEvents_OnDeactivateEventHandler h ) ;
    public virtual extern void remove_OnDeactivate ( IPivotChartXEvents_OnDeactivateEventHandler h ) ;
    /// <summary>
    /// OnKeyPress handlers can change the key through their ref parameter.
    /// </summary>
    public virtual extern void add_OnKeyPress ( IPivotChartXEvents_OnKeyPressEventHandler h ) ;
    public virtual extern void remove_OnKeyPress ( IPivotChartXEvents_OnKeyPressEventHandler h ) ;
    public virtual extern void add_OnPaint ( IPivotChartXEvents_OnPaintEventHandler h ) ;
    public virtual extern void remove_OnPaint ( IPivotChartXEvents_OnPaintEventHandler h ) ;
  }
}

/*
 * Declares the outgoing event interface that the chart control calls on its listeners: seven
 * parameterless notifications and one key-press callback whose key code the listener can change.
 * The sink helper implements it, and the event provider subscribes that helper through the
 * connection point it finds by this interface's Guid.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  /// <summary>
  /// The interface is IDispatch-only, so the control invokes these methods by DispId. The numbers
  /// must stay as the control defines them, or the sink helper's methods are never reached.
  /// </summary>
  [ ComImport ]
  [ TypeLibType(0x1000) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsIDispatch) ]
  [ Guid ( "840BA01E-6AE5-4E67-B37A-8A58BDD04333" ) ]
  public interface IPivotChartXEvents
  {
    // Methods
    [ DispId(201) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnActivate () ;

    [ DispId(202) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnClick () ;

    [ DispId(203) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnCreate () ;

    [ DispId(204) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnDblClick () ;

    [ DispId(205) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnDestroy () ;

    [ DispId(206) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnDeactivate () ;

    /// <summary>
    /// Because the parameter is [In, Out] ref, whatever value a handler leaves in Key travels back
    /// to the control after the call.
    /// </summary>
    [ DispId(207) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnKeyPress ( [ In, Out ]
                      ref Int16 Key ) ;

    [ DispId(208) ] 
    [ MethodImpl ( MethodImplOptions.PreserveSig |
                   MethodImplOptions.InternalCall,
                   MethodCodeType = MethodCodeType.Runtime ) ]
    void OnPaint () ;
  }
}

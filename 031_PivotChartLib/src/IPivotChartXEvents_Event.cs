/*
 * Delegate types, one per event in IPivotChartXEvents and with matching signatures, which the sink
 * helper stores and invokes. ComVisible(false) keeps them out of anything exported to COM.
 */
using System;
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnActivateEventHandler () ;

  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnClickEventHandler () ;

  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnCreateEventHandler () ;

  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnDblClickEventHandler () ;

  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnDestroyEventHandler () ;

  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnDeactivateEventHandler () ;

  /// <summary>
  /// Key is passed by reference, so a handler can replace the key code that is reported back to the
  /// control.
  /// </summary>
  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnKeyPressEventHandler ([ In, Out ] ref Int16 Key);

  [ ComVisible(false) ]
  public delegate void IPivotChartXEvents_OnPaintEventHandler () ;


}

using System;
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  /// <summary>
  /// Coclass interface of the chart control: the default interface together with its events. Code
  /// that names PivotChartX gets a PivotChartXClass instance through the CoClass attribute.
  /// </summary>
  [ ComImport ]
  [ Guid ( "1296016E-6EFD-40B0-AE57-50ED3DFC6C21" ) ]
  [ CoClass ( typeof(PivotChartXClass) ) ]
  public interface PivotChartX : IPivotChartX, IPivotChartXEvents_Event
  {
  }

  /// <summary>
  /// Managed event interface over the IPivotChartXEvents source interface. Each event is the pair
  /// of add and remove accessors that IPivotChartXEvents_EventProvider implements by advising one
  /// sink helper per handler on the control's connection point.
  /// </summary>
  [ ComVisible(false) ]
  [ ComEventInterface ( typeof(IPivotChartXEvents), typeof(IPivotChartXEvents_EventProvider) ) ]
  public interface IPivotChartXEvents_Event
  {
    void add_OnActivate ( IPivotChartXEvents_OnActivateEventHandler h ) ;
    void remove_OnActivate ( IPivotChartXEvents_OnActivateEventHandler h ) ;
    void add_OnClick ( IPivotChartXEvents_OnClickEventHandler h ) ;
    void remove_OnClick ( IPivotChartXEvents_OnClickEventHandler h ) ;
    void add_OnCreate ( IPivotChartXEvents_OnCreateEventHandler h ) ;
    void remove_OnCreate ( IPivotChartXEvents_OnCreateEventHandler h ) ;
    void add_OnDblClick ( IPivotChartXEvents_OnDblClickEventHandler h ) ;
    void remove_OnDblClick ( IPivotChartXEvents_OnDblClickEventHandler h ) ;
    void add_OnDestroy ( IPivotChartXEvents_OnDestroyEventHandler h ) ;
    void remove_OnDestroy ( IPivotChartXEvents_OnDestroyEventHandler h ) ;
    void add_OnDeactivate ( IPivotChartXEvents_OnDeactivateEventHandler h ) ;
    void remove_OnDeactivate ( IPivotChartXEvents_OnDeactivateEventHandler h ) ;
    void add_OnKeyPress ( IPivotChartXEvents_OnKeyPressEventHandler h ) ;
    void remove_OnKeyPress ( IPivotChartXEvents_OnKeyPressEventHandler h ) ;
    void add_OnPaint ( IPivotChartXEvents_OnPaintEventHandler h ) ;
    void remove_OnPaint ( IPivotChartXEvents_OnPaintEventHandler h ) ;
  }
}

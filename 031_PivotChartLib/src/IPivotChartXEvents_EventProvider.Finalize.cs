using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace PivotChartLib
{
  sealed partial class IPivotChartXEvents_EventProvider
  {
    /// <summary>
    /// Tears the provider down: every sink helper still advised is unadvised and the connection
    /// point is released, so the provider is back in its unconnected state. Dispose calls this; a
    /// failure on the way leaves the rest to the control.
    /// </summary>
    public void Finalize()
    {
      Monitor.Enter ( this ) ;
      try
      {
        if ( m_ConnectionPoint != null )
        {
          int count = m_aEventSinkHelpers.Count ;
          for ( int i = 0 ; i < count ; i++ )
          {
            IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper)m_aEventSinkHelpers[i] ;
            m_ConnectionPoint.Unadvise ( helper.m_dwCookie ) ;
          }
          Marshal.ReleaseComObject ( m_ConnectionPoint ) ;
          m_ConnectionPoint = null ;
          m_aEventSinkHelpers = null ;
        }
      }
      catch ( Exception )
      {
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
    }
  }
}

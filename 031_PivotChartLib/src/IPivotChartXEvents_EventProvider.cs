/*
 * Bridges .NET event subscriptions to the control's COM connection point. Each add_ call creates a
 * new sink helper that holds just that one delegate, advises it on the connection point and keeps
 * it, with its cookie, in a list. Each remove_ call finds the first helper holding an equal
 * delegate, unadvises it and drops it. The connection point is looked up lazily by Init on the
 * first add and released when the last helper is removed, and all add and remove calls lock on the
 * provider instance to keep the list and the connection point in step.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Threading;

namespace PivotChartLib
{
  sealed partial class IPivotChartXEvents_EventProvider : IPivotChartXEvents_Event, IDisposable
  {
    // Fields
    private ArrayList m_aEventSinkHelpers ;
    /// <summary>
    /// Holds the COM source object passed to the constructor; only Init reads it, to find the
    /// connection point.
    /// </summary>
    private UCOMIConnectionPointContainer m_ConnectionPointContainer ;
    /// <summary>
    /// Null whenever no handler is registered. The add methods test it to decide whether Init must
    /// run, and the remove methods reset it to null together with the helper list.
    /// </summary>
    private UCOMIConnectionPoint m_ConnectionPoint;

    // Methods
    public void add_OnActivate(IPivotChartXEvents_OnActivateEventHandler h)
    {
      // Takes the same lock as every add and remove method, so a concurrent remove cannot release
      // the connection point between the null check and Advise.
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          // Runs on the first subscription, or on the first one after the last was removed: it
          // looks up the connection point and creates an empty helper list.
          Init ();
        }
        // A separate helper per handler gives each one its own COM connection and cookie.
        // Registering the same delegate twice therefore yields two connections, and the handler
        // runs twice per event.
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        // Advise hands the helper to the control and returns the cookie needed to unadvise it
        // later. If Advise throws, the helper is never added and the finally block still releases
        // the lock.
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnActivateDelegate = h ;
        // The list keeps registration order, which decides which duplicate a remove drops first.
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// Removes at most one registration: the first helper whose activate delegate equals h.
    /// Delegate equality compares target and method, so a newly built delegate for the same method
    /// and target still matches. Example: two adds of the same handler leave two helpers; one
    /// remove unadvises the first, and the handler still fires once per event.
    /// </summary>
    public void remove_OnActivate(IPivotChartXEvents_OnActivateEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        // A null list means nothing is registered, so count is 0, the loop does not run and the
        // call does nothing. The same holds when no helper matches.
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          // The null check skips helpers registered for other events, whose activate field stays
          // null.
          if ((helper.m_OnActivateDelegate != null) && (helper.m_OnActivateDelegate.Equals(h) == true))
          {
            // Removing at i and then breaking keeps the loop from reading past the shortened list.
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            // count is the size before RemoveAt, so 1 means the list is now empty: the connection
            // point is released, both fields are reset, and the next add calls Init again. With
            // count 2, the connection point stays for the remaining helper.
            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    /// <summary>
    /// Follows the same steps as add_OnActivate, but the helper carries only the click delegate, so
    /// it answers only OnClick calls.
    /// </summary>
    public void add_OnClick(IPivotChartXEvents_OnClickEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnClickDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// Mirrors remove_OnActivate but matches on the click delegate. Removing the last helper of any
    /// event kind releases the shared connection point.
    /// </summary>
    public void remove_OnClick(IPivotChartXEvents_OnClickEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnClickDelegate != null) && (helper.m_OnClickDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    /// <summary>
    /// Registers h as the only delegate on a new helper, so that helper reacts to OnCreate alone.
    /// </summary>
    public void add_OnCreate(IPivotChartXEvents_OnCreateEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnCreateDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// Matches on the create delegate; the count check covers helpers for all events, not just this
    /// one.
    /// </summary>
    public void remove_OnCreate(IPivotChartXEvents_OnCreateEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnCreateDelegate != null) && (helper.m_OnCreateDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    /// <summary>
    /// Follows the same pattern: one helper and one cookie per double-click handler.
    /// </summary>
    public void add_OnDblClick(IPivotChartXEvents_OnDblClickEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnDblClickDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// Unadvises the first matching double-click helper, and does nothing if none matches.
    /// </summary>
    public void remove_OnDblClick(IPivotChartXEvents_OnDblClickEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnDblClickDelegate != null) && (helper.m_OnDblClickDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    /// <summary>
    /// Each destroy handler gets its own helper and its own COM connection.
    /// </summary>
    public void add_OnDestroy(IPivotChartXEvents_OnDestroyEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnDestroyDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// Drops the first matching destroy helper and, if it was the last helper of any kind, the
    /// connection point as well.
    /// </summary>
    public void remove_OnDestroy(IPivotChartXEvents_OnDestroyEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnDestroyDelegate != null) && (helper.m_OnDestroyDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    public void add_OnDeactivate(IPivotChartXEvents_OnDeactivateEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnDeactivateDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    public void remove_OnDeactivate(IPivotChartXEvents_OnDeactivateEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnDeactivateDelegate != null) && (helper.m_OnDeactivateDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    /// <summary>
    /// The helper passes the key to h by reference, so h can change the key the control sees.
    /// </summary>
    public void add_OnKeyPress(IPivotChartXEvents_OnKeyPressEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnKeyPressDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// Matches on the key-press delegate; the same h registered twice needs two removes.
    /// </summary>
    public void remove_OnKeyPress(IPivotChartXEvents_OnKeyPressEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnKeyPressDelegate != null) && (helper.m_OnKeyPressDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    public void add_OnPaint(IPivotChartXEvents_OnPaintEventHandler h)
    {
      Monitor.Enter ( this ) ;
      try
      {
        if (m_ConnectionPoint == null)
        {
          Init ();
        }
        IPivotChartXEvents_SinkHelper helper = new IPivotChartXEvents_SinkHelper();
        Int32 cookie = 0;
        m_ConnectionPoint.Advise ( helper , out cookie ) ;
        helper.m_dwCookie = cookie ;
        helper.m_OnPaintDelegate = h ;
        m_aEventSinkHelpers.Add ( helper ) ;
      }
      finally
      {
        Monitor.Exit ( this ) ;
      }
      return;
    }
    /// <summary>
    /// As with the other remove methods, calling it for a handler that was never registered leaves
    /// everything unchanged.
    /// </summary>
    public void remove_OnPaint(IPivotChartXEvents_OnPaintEventHandler h)
    {
      Monitor.Enter(this);
      try
      {
        Int32 count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
        for (Int32 i = 0; i < count; i++)
        {
          IPivotChartXEvents_SinkHelper helper = (IPivotChartXEvents_SinkHelper) m_aEventSinkHelpers[i];
          if ((helper.m_OnPaintDelegate != null) && (helper.m_OnPaintDelegate.Equals(h) == true))
          {
            m_aEventSinkHelpers.RemoveAt(i);
            m_ConnectionPoint.Unadvise(helper.m_dwCookie);

            if ( count == 1 )
            {
              Marshal.ReleaseComObject(m_ConnectionPoint);
              m_ConnectionPoint = null;
              m_aEventSinkHelpers = null;
            }
            break;
          }
        }
      }
      finally
      {
        Monitor.Exit(this);
      }
      return;
    }
    /// <summary>
    /// Asks the container for the connection point of IPivotChartXEvents, using the same Guid that
    /// interface declares, and starts a fresh helper list. The add methods call it under the lock,
    /// and only when m_ConnectionPoint is null.
    /// </summary>
    private void Init()
    {
      UCOMIConnectionPoint point = null;
      Guid guid = new Guid ( "{840BA01E-6AE5-4E67-B37A-8A58BDD04333}" );
      m_ConnectionPointContainer.FindConnectionPoint ( ref guid , out point ) ;
      m_ConnectionPoint = point ;
      m_aEventSinkHelpers = new ArrayList();
      return;
    }

    // Constructors
    public IPivotChartXEvents_EventProvider(Object objSource)
    {
      // The cast throws InvalidCastException if objSource is not a COM connection point container,
      // so a bad source fails here rather than on the first add.
      m_ConnectionPointContainer = (UCOMIConnectionPointContainer)objSource;
    }
    public void Dispose()
    {
      Finalize();
      // Stops the garbage collector from finalizing this object again after the call above.
      GC.SuppressFinalize(this);
    }
  }
}

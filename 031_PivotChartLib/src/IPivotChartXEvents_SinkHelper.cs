/*
 * COM sink object that the event provider advises on the control's connection point. The control
 * calls its IPivotChartXEvents methods, and each method forwards to its stored delegate, or does
 * nothing if that delegate is null. The provider sets one delegate per helper and keeps the cookie
 * here so it can later unadvise this same helper.
 */
using System.Runtime.InteropServices;

namespace PivotChartLib
{
  /// <summary>
  /// ClassInterfaceType.None means COM sees only the implemented IPivotChartXEvents interface,
  /// which is the interface the connection point calls through.
  /// </summary>
  [ ClassInterface(ClassInterfaceType.None) ]
  public sealed class IPivotChartXEvents_SinkHelper : IPivotChartXEvents
  {
    /// <summary>
    /// Set by the provider from the value Advise returns; it is zero until then.
    /// </summary>
    public int m_dwCookie ;
    public IPivotChartXEvents_OnActivateEventHandler m_OnActivateDelegate ;
    public IPivotChartXEvents_OnClickEventHandler m_OnClickDelegate ;
    public IPivotChartXEvents_OnCreateEventHandler m_OnCreateDelegate ;
    public IPivotChartXEvents_OnDblClickEventHandler m_OnDblClickDelegate ;
    public IPivotChartXEvents_OnDestroyEventHandler m_OnDestroyDelegate ;
    public IPivotChartXEvents_OnDeactivateEventHandler m_OnDeactivateDelegate ;
    public IPivotChartXEvents_OnKeyPressEventHandler m_OnKeyPressDelegate ;
    public IPivotChartXEvents_OnPaintEventHandler m_OnPaintDelegate ;

    // Methods
    public void OnActivate()
    {
      if ( m_OnActivateDelegate != null )
      {
        m_OnActivateDelegate () ;
        return;
      }
      return;
    }
    public void OnClick()
    {
      if ( m_OnClickDelegate != null )
      {
        m_OnClickDelegate () ;
        return;
      }
      return;
    }
    public void OnCreate()
    {
      if ( m_OnCreateDelegate != null )
      {
        m_OnCreateDelegate () ;
        return;
      }
      return;
    }
    public void OnDblClick()
    {
      if ( m_OnDblClickDelegate != null )
      {
        m_OnDblClickDelegate () ;
        return;
      }
      return;
    }
    public void OnDestroy()
    {
      if ( m_OnDestroyDelegate != null )
      {
        m_OnDestroyDelegate () ;
        return;
      }
      return;
    }
    public void OnDeactivate()
    {
      if ( m_OnDeactivateDelegate != null )
      {
        m_OnDeactivateDelegate () ;
        return;
      }
      return;
    }
    /// <summary>
    /// a is passed on by reference, so a value the handler writes goes back out to the control
    /// through the [In, Out] parameter.
    /// </summary>
    public void OnKeyPress ( ref short a )
    {
      if ( m_OnKeyPressDelegate != null )
      {
        m_OnKeyPressDelegate (ref a) ;
        return;
      }
      return;
    }
    public void OnPaint()
    {
      if ( m_OnPaintDelegate != null )
      {
        m_OnPaintDelegate () ;
        return;
      }
      return;
    }

    // Constructors
    internal IPivotChartXEvents_SinkHelper()
    {
      // Every field starts at zero or null, so a helper does nothing until the provider assigns a
      // delegate.
      m_dwCookie = 0 ;
      m_OnPaintDelegate = null ;
      m_OnKeyPressDelegate = null ;
      m_OnDeactivateDelegate = null ;
      m_OnDestroyDelegate = null ;
      m_OnDblClickDelegate = null ;
      m_OnCreateDelegate = null ;
      m_OnClickDelegate = null ;
      m_OnActivateDelegate = null ;
    }
  }
}

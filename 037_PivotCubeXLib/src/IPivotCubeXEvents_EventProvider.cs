/*
 * Connects the COM connection-point event model to .NET event accessors for the pivot cube events.
 * The constructor stores a container object, and Init asks it for the connection point only on the
 * first add_ call. Each add_ accessor creates a sink helper, registers it with Advise, records the
 * returned cookie and the caller's delegate on it, and appends it to one list shared by every
 * event. Each remove_ accessor scans that list for the first helper whose field for its event
 * holds an equal delegate, and unregisters that helper by cookie. If the removed helper was the
 * last one of any kind, the accessor releases the connection point and clears both fields, so the
 * next add starts over. All add and remove calls lock on the instance.
 */
namespace PivotCubeXLib {
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    
    
    internal sealed partial class IPivotCubeXEvents_EventProvider : IPivotCubeXEvents_Event, System.IDisposable {
        /// <summary>
        /// Set once by the constructor from the caller's object; Init queries it each time the
        /// connection point has to be found again.
        /// </summary>
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// One list holds the helpers for every event type. It is null until the first add, and it
        /// is set back to null together with m_ConnectionPoint when the last helper is removed.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means not connected: each add_ method checks this field, not the list, to decide
        /// whether Init must run first.
        /// </summary>
        private UCOMIConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point for the event interface identified by the GUID below and
        /// starts an empty helper list; callers invoke it only while holding the lock and only
        /// while m_ConnectionPoint is null.
        /// </summary>
        private void Init() {
            UCOMIConnectionPoint pCP = null;
            // The 16 bytes form the interface ID passed to FindConnectionPoint; changing any byte
            // makes the lookup ask for a different event interface.
            System.Guid g = new System.Guid(new byte[] {
                        162,
                        92,
                        219,
                        149,
                        180,
                        133,
                        130,
                        74,
                        170,
                        43,
                        93,
                        91,
                        15,
                        89,
                        62,
                        194});
            // FindConnectionPoint takes the ID by ref as its signature requires and hands the
            // result back through pCP; a failing lookup throws here, leaving m_ConnectionPoint
            // null so a later add tries again.
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
            m_ConnectionPoint = pCP;
            // A fresh list replaces any earlier one. The remove methods null the list together
            // with the connection point, so no registered helper is lost here.
            m_aEventSinkHelpers = new ArrayList();
        }
        
        /// <summary>
        /// Subscribes handler to OnNextRecord with its own sink helper and its own Advise
        /// registration. Adding the same delegate twice therefore creates two registrations, and it
        /// takes two remove calls to undo them.
        /// </summary>
        public void add_OnNextRecord(IPivotCubeXEvents_OnNextRecordEventHandler handler) {
            // The lock stops a concurrent remove from releasing the connection point between the
            // null check and Advise, and keeps list updates from interleaving.
            lock (this) {
                // This holds for the first subscription after construction and for the first one
                // after the last helper was removed; either way the connection point must be
                // looked up again.
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                // Advise registers the helper as a sink with the COM source and returns a cookie
                // identifying this one registration; if it throws, the helper is never added to
                // the list.
                m_ConnectionPoint.Advise(helper, out cookie);
                // The cookie is the only handle Unadvise accepts, so it is kept on the helper that
                // owns the registration.
                helper.m_dwCookie = cookie;
                // This method sets only the OnNextRecord field of the new helper;
                // remove_OnNextRecord finds the helper by comparing this field.
                helper.m_OnNextRecordDelegate = handler;
                // The helper is added only after Advise has succeeded, so the list holds only
                // registrations the source accepted.
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Cancels one OnNextRecord subscription: the first helper in list order whose OnNextRecord
        /// delegate equals handler. If no helper matches, or nothing was ever added, the call
        /// changes nothing.
        /// </summary>
        public void remove_OnNextRecord(IPivotCubeXEvents_OnNextRecordEventHandler handler) {
            lock (this) {
                // The list is null before the first add and after the last removal, so a null list
                // counts as zero helpers and the loop is skipped.
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        // Helpers created by other add_ methods leave this field null and are
                        // skipped. Delegate Equals compares target and method, so a separately
                        // created delegate for the same method on the same instance still matches.
                        if (((helper.m_OnNextRecordDelegate != null) 
                                    && ((helper.m_OnNextRecordDelegate.Equals(handler) != false)))) {
                            // The helper leaves the list before Unadvise is called, so it is
                            // already out of the list even if Unadvise throws.
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // count was read before RemoveAt, so count > 1 means other helpers
                            // remain, for this event or any other, and they still need the
                            // connection point. For example, count 3 leaves 2 helpers and the
                            // method stops here.
                            if ((count > 1)) {
                                break;
                            }
                            // Reached only when count was 1, so the removed helper was the last
                            // one. The connection point's runtime wrapper is released and both
                            // fields are nulled, so the next add_ call runs Init again.
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        // The index advances only on a mismatch; every match path breaks, so each
                        // call removes at most one subscription.
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Same lazy-connect, Advise and record sequence as add_OnNextRecord, but the handler goes
        /// into the MapCalcMeasureSetVar field of a new helper that gets its own cookie.
        /// </summary>
        public void add_MapCalcMeasureSetVar(IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_MapCalcMeasureSetVar looks only at this field, so a handler added here
                // cannot be removed through another event's remove method.
                helper.m_MapCalcMeasureSetVarDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first helper whose MapCalcMeasureSetVar delegate equals handler. For
        /// example, with helpers [OnClick, MapCalcMeasureSetVar], count is 2: index 0 is skipped,
        /// index 1 is removed and unadvised, and because 2 &gt; 1 the connection point stays.
        /// </summary>
        public void remove_MapCalcMeasureSetVar(IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_MapCalcMeasureSetVarDelegate != null) 
                                    && ((helper.m_MapCalcMeasureSetVarDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Subscribes a MapCalcMeasureGetFunction handler; the connection point is found by Init
        /// only if none is held, and the new helper joins the shared list after Advise returns its
        /// cookie.
        /// </summary>
        public void add_MapCalcMeasureGetFunction(IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_MapCalcMeasureGetFunctionDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Scans for a MapCalcMeasureGetFunction match. With a one-element list holding that match,
        /// count is 1, so after Unadvise the connection point is released and both fields become
        /// null.
        /// </summary>
        public void remove_MapCalcMeasureGetFunction(IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_MapCalcMeasureGetFunctionDelegate != null) 
                                    && ((helper.m_MapCalcMeasureGetFunctionDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnToolbarDropDown subscription as a separate Advise registration; two adds of
        /// the same delegate give two helpers with different cookies.
        /// </summary>
        public void add_OnToolbarDropDown(IPivotCubeXEvents_OnToolbarDropDownEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnToolbarDropDownDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// After two adds of the same OnToolbarDropDown delegate, the first call removes the
        /// earlier helper, and a second call is needed to remove the later one.
        /// </summary>
        public void remove_OnToolbarDropDown(IPivotCubeXEvents_OnToolbarDropDownEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnToolbarDropDownDelegate != null) 
                                    && ((helper.m_OnToolbarDropDownDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Registers an OnSeriesClick handler on a new helper; if Advise fails, nothing is added to
        /// the list and m_ConnectionPoint keeps whatever Init set.
        /// </summary>
        public void add_OnSeriesClick(IPivotCubeXEvents_OnSeriesClickEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnSeriesClickDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Looks for an OnSeriesClick match. A handler that was never added loops through all count
        /// helpers without a match and leaves the list and connection unchanged.
        /// </summary>
        public void remove_OnSeriesClick(IPivotCubeXEvents_OnSeriesClickEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnSeriesClickDelegate != null) 
                                    && ((helper.m_OnSeriesClickDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// OnFocusedCell subscription: connects lazily under the lock, then records cookie and
        /// delegate on a fresh helper before appending it.
        /// </summary>
        public void add_OnFocusedCell(IPivotCubeXEvents_OnFocusedCellEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnFocusedCellDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Matches on the OnFocusedCell field only. With helpers [OnFocusedCell, OnFocusedCell]
        /// holding different delegates, the one equal to handler is removed and the other keeps its
        /// registration.
        /// </summary>
        public void remove_OnFocusedCell(IPivotCubeXEvents_OnFocusedCellEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnFocusedCellDelegate != null) 
                                    && ((helper.m_OnFocusedCellDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnMapFilter handler; the helper stores only this delegate plus the cookie that
        /// later identifies the registration to Unadvise.
        /// </summary>
        public void add_OnMapFilter(IPivotCubeXEvents_OnMapFilterEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_OnMapFilter compares against this field, and helpers from other add_
                // methods leave it null, so they never match.
                helper.m_OnMapFilterDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one OnMapFilter subscription. If it is the only helper in the list, the whole
        /// connection is released and the next add of any event looks up the connection point
        /// again.
        /// </summary>
        public void remove_OnMapFilter(IPivotCubeXEvents_OnMapFilterEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnMapFilterDelegate != null) 
                                    && ((helper.m_OnMapFilterDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// OnMapChange subscription follows the same order: ensure connection, Advise, store
        /// cookie, store delegate, append.
        /// </summary>
        public void add_OnMapChange(IPivotCubeXEvents_OnMapChangeEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnMapChangeDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Cancels the first matching OnMapChange helper. Because count includes helpers of all
        /// events, an OnMapChange removal keeps the connection open while any other event still has
        /// a subscriber.
        /// </summary>
        public void remove_OnMapChange(IPivotCubeXEvents_OnMapChangeEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnMapChangeDelegate != null) 
                                    && ((helper.m_OnMapChangeDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnDropDownChart handler through its own Advise call, so each add costs one
        /// registration at the COM source.
        /// </summary>
        public void add_OnDropDownChart(IPivotCubeXEvents_OnDropDownChartEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDropDownChartDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first helper with an equal OnDropDownChart delegate and unadvises its
        /// cookie. Index positions of later helpers shift down by one after RemoveAt, but the
        /// method breaks immediately, so no index is reused.
        /// </summary>
        public void remove_OnDropDownChart(IPivotCubeXEvents_OnDropDownChartEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnDropDownChartDelegate != null) 
                                    && ((helper.m_OnDropDownChartDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Subscribes an OnGetCellValue handler on a new helper; the lock keeps this add from
        /// running while another thread's remove releases the connection point.
        /// </summary>
        public void add_OnGetCellValue(IPivotCubeXEvents_OnGetCellValueEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the OnGetCellValue field is set here; the cookie on the line above is what
                // remove_OnGetCellValue passes to Unadvise.
                helper.m_OnGetCellValueDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Searches for an OnGetCellValue match. For example, a list of [OnPaint, OnGetCellValue,
        /// OnClick] has count 3; the match at index 1 is removed and unadvised, and since 3 &gt; 1
        /// the method breaks.
        /// </summary>
        public void remove_OnGetCellValue(IPivotCubeXEvents_OnGetCellValueEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnGetCellValueDelegate != null) 
                                    && ((helper.m_OnGetCellValueDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// OnCustomWrapData subscription: lazily connects, registers a new helper with Advise and
        /// keeps it in the shared list.
        /// </summary>
        public void add_OnCustomWrapData(IPivotCubeXEvents_OnCustomWrapDataEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnCustomWrapDataDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one OnCustomWrapData subscription. A null list, which exists before any add and
        /// after the last removal, makes count 0, so the loop never runs.
        /// </summary>
        public void remove_OnCustomWrapData(IPivotCubeXEvents_OnCustomWrapDataEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnCustomWrapDataDelegate != null) 
                                    && ((helper.m_OnCustomWrapDataDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnPaint handler as its own registration; the helper's cookie ties this delegate
        /// to exactly one Advise call.
        /// </summary>
        public void add_OnPaint(IPivotCubeXEvents_OnPaintEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnPaintDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Finds the first OnPaint helper with an equal delegate. When that helper was the only
        /// entry, the connection point wrapper is released and both fields are reset to null.
        /// </summary>
        public void remove_OnPaint(IPivotCubeXEvents_OnPaintEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnPaintDelegate != null) 
                                    && ((helper.m_OnPaintDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// OnKeyPress subscription; if m_ConnectionPoint is null, Init runs first and replaces the
        /// list with a new empty one before this helper is added.
        /// </summary>
        public void add_OnKeyPress(IPivotCubeXEvents_OnKeyPressEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnKeyPressDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first matching OnKeyPress helper. The remaining helpers, for any event, keep
        /// their cookies and registrations untouched.
        /// </summary>
        public void remove_OnKeyPress(IPivotCubeXEvents_OnKeyPressEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnKeyPressDelegate != null) 
                                    && ((helper.m_OnKeyPressDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnDeactivate handler on a new helper after making sure a connection point is
        /// held.
        /// </summary>
        public void add_OnDeactivate(IPivotCubeXEvents_OnDeactivateEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDeactivateDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Cancels one OnDeactivate subscription. With count 2 and a match at index 0, the helper
        /// is removed, its cookie unadvised, and the loop stops because 2 &gt; 1.
        /// </summary>
        public void remove_OnDeactivate(IPivotCubeXEvents_OnDeactivateEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnDeactivateDelegate != null) 
                                    && ((helper.m_OnDeactivateDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Registers an OnDestroy handler: Advise first, then cookie and delegate are stored, then
        /// the helper is appended.
        /// </summary>
        public void add_OnDestroy(IPivotCubeXEvents_OnDestroyEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDestroyDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first OnDestroy helper whose delegate equals handler. If the list holds no
        /// OnDestroy helper, every iteration skips on the null field and the call returns with
        /// nothing changed.
        /// </summary>
        public void remove_OnDestroy(IPivotCubeXEvents_OnDestroyEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnDestroyDelegate != null) 
                                    && ((helper.m_OnDestroyDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnDblClick subscription as a separate Advise registration with its own cookie.
        /// </summary>
        public void add_OnDblClick(IPivotCubeXEvents_OnDblClickEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDblClickDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Matches only the OnDblClick field. A list holding just this one helper has count 1, so
        /// after Unadvise the connection is released and the next add runs Init.
        /// </summary>
        public void remove_OnDblClick(IPivotCubeXEvents_OnDblClickEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnDblClickDelegate != null) 
                                    && ((helper.m_OnDblClickDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// OnCreate subscription: lazily obtains the connection point under the lock, then
        /// registers and records a new helper.
        /// </summary>
        public void add_OnCreate(IPivotCubeXEvents_OnCreateEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnCreateDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first OnCreate helper with an equal delegate and unadvises it; the
        /// connection survives while count before removal exceeded 1.
        /// </summary>
        public void remove_OnCreate(IPivotCubeXEvents_OnCreateEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnCreateDelegate != null) 
                                    && ((helper.m_OnCreateDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnClick handler on a new helper. This is separate from OnDblClick, whose helpers
        /// use a different field.
        /// </summary>
        public void add_OnClick(IPivotCubeXEvents_OnClickEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnClickDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one OnClick subscription. With [OnClick(a), OnClick(b)] and handler b, index 0
        /// fails Equals, index 1 matches and is removed, and count 2 keeps the connection open for
        /// a.
        /// </summary>
        public void remove_OnClick(IPivotCubeXEvents_OnClickEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnClickDelegate != null) 
                                    && ((helper.m_OnClickDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Adds an OnActivate handler, registering a fresh helper with Advise and appending it to
        /// the shared list.
        /// </summary>
        public void add_OnActivate(IPivotCubeXEvents_OnActivateEventHandler handler) {
            lock (this) {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                IPivotCubeXEvents_SinkHelper helper = new IPivotCubeXEvents_SinkHelper();
                int cookie;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnActivateDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Cancels the first OnActivate subscription equal to handler. When it was the last helper
        /// of any event, the connection point is released and both fields become null.
        /// </summary>
        public void remove_OnActivate(IPivotCubeXEvents_OnActivateEventHandler handler) {
            lock (this) {
                int count = (m_aEventSinkHelpers == null) ? 0 : m_aEventSinkHelpers.Count;
                int index = 0;
                if (0 < count) {
                    do  {
                        IPivotCubeXEvents_SinkHelper helper = ((IPivotCubeXEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                        if (((helper.m_OnActivateDelegate != null) 
                                    && ((helper.m_OnActivateDelegate.Equals(handler) != false)))) {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if ((count > 1)) {
                                break;
                            }
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                            break;
                        }
                        index = (index + 1);
                    }
                    while ((index < count));
                }
            }
        }
        
        /// <summary>
        /// Stores the container only; the cast throws InvalidCastException if the object does not
        /// support UCOMIConnectionPointContainer, and no connection-point call is made until the
        /// first add_ method runs.
        /// </summary>
        public IPivotCubeXEvents_EventProvider(object container) {
            m_ConnectionPointContainer = ((UCOMIConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Runs the class's Finalize method directly, then tells the garbage collector not to run
        /// the finalizer for this object again.
        /// </summary>
        public void Dispose() {
            Finalize();
            // This runs after Finalize, so if Finalize throws, finalization is not suppressed.
            System.GC.SuppressFinalize(this);
        }
    }
}

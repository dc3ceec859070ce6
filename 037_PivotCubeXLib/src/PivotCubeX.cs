/*
 * Declares the managed face of the control for COM interop. PivotCubeX joins the control's default
 * interface with its event interface, so a single reference reaches both methods and events.
 * Through the CoClass attribute, creating a PivotCubeX creates the class that implements it. The
 * event interface holds only add and remove methods. ComEventInterface ties those to the
 * IPivotCubeXEvents source interface and to the provider class, which does the connection-point
 * work at run time.
 */
namespace PivotCubeXLib
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Coclass interface of the control: the default interface together with its events. Code
    /// that names PivotCubeX gets a PivotCubeXClass instance through the CoClass attribute.
    /// </summary>
    [ComImport]
    [Guid("5EB110DE-1E6E-4A13-ACC0-99418CD1D1D1")]
    [CoClass(typeof(PivotCubeXClass))]
    public interface PivotCubeX : IPivotCubeX, IPivotCubeXEvents_Event
    {
    }

    /// <summary>
    /// Managed event interface over the IPivotCubeXEvents source interface. Each event is the pair
    /// of add and remove accessors that IPivotCubeXEvents_EventProvider implements by advising one
    /// sink helper per handler on the control's connection point.
    /// </summary>
    [ComVisible(false)]
    [ComEventInterface(typeof(IPivotCubeXEvents), typeof(IPivotCubeXEvents_EventProvider))]
    public interface IPivotCubeXEvents_Event
    {
        /// <summary>
        /// Accessors come in add and remove pairs, one pair per event. A handler is detached only
        /// when remove gets a delegate equal to the one given to add. Keep the delegate in a field
        /// rather than writing a new lambda for remove, because a fresh lambda does not match.
        /// </summary>
        void add_OnNextRecord(IPivotCubeXEvents_OnNextRecordEventHandler handler);
        void remove_OnNextRecord(IPivotCubeXEvents_OnNextRecordEventHandler handler);
        /// <summary>
        /// These two events lack the On prefix that the other events carry. The accessor names
        /// follow each event name exactly, so callers must spell them that way.
        /// </summary>
        void add_MapCalcMeasureSetVar(IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler handler);
        void remove_MapCalcMeasureSetVar(IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler handler);
        void add_MapCalcMeasureGetFunction(IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler handler);
        void remove_MapCalcMeasureGetFunction(IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler handler);
        void add_OnToolbarDropDown(IPivotCubeXEvents_OnToolbarDropDownEventHandler handler);
        void remove_OnToolbarDropDown(IPivotCubeXEvents_OnToolbarDropDownEventHandler handler);
        void add_OnSeriesClick(IPivotCubeXEvents_OnSeriesClickEventHandler handler);
        void remove_OnSeriesClick(IPivotCubeXEvents_OnSeriesClickEventHandler handler);
        void add_OnFocusedCell(IPivotCubeXEvents_OnFocusedCellEventHandler handler);
        void remove_OnFocusedCell(IPivotCubeXEvents_OnFocusedCellEventHandler handler);
        void add_OnMapFilter(IPivotCubeXEvents_OnMapFilterEventHandler handler);
        void remove_OnMapFilter(IPivotCubeXEvents_OnMapFilterEventHandler handler);
        void add_OnMapChange(IPivotCubeXEvents_OnMapChangeEventHandler handler);
        void remove_OnMapChange(IPivotCubeXEvents_OnMapChangeEventHandler handler);
        void add_OnDropDownChart(IPivotCubeXEvents_OnDropDownChartEventHandler handler);
        void remove_OnDropDownChart(IPivotCubeXEvents_OnDropDownChartEventHandler handler);
        /// <summary>
        /// Handlers attached here run from the control's connection point, not from a managed
        /// raise. Their argument types come from the delegate types named in each signature.
        /// </summary>
        void add_OnGetCellValue(IPivotCubeXEvents_OnGetCellValueEventHandler handler);
        void remove_OnGetCellValue(IPivotCubeXEvents_OnGetCellValueEventHandler handler);
        void add_OnCustomWrapData(IPivotCubeXEvents_OnCustomWrapDataEventHandler handler);
        void remove_OnCustomWrapData(IPivotCubeXEvents_OnCustomWrapDataEventHandler handler);
        void add_OnPaint(IPivotCubeXEvents_OnPaintEventHandler handler);
        void remove_OnPaint(IPivotCubeXEvents_OnPaintEventHandler handler);
        void add_OnKeyPress(IPivotCubeXEvents_OnKeyPressEventHandler handler);
        void remove_OnKeyPress(IPivotCubeXEvents_OnKeyPressEventHandler handler);
        void add_OnDeactivate(IPivotCubeXEvents_OnDeactivateEventHandler handler);
        void remove_OnDeactivate(IPivotCubeXEvents_OnDeactivateEventHandler handler);
        void add_OnDestroy(IPivotCubeXEvents_OnDestroyEventHandler handler);
        void remove_OnDestroy(IPivotCubeXEvents_OnDestroyEventHandler handler);
        void add_OnDblClick(IPivotCubeXEvents_OnDblClickEventHandler handler);
        void remove_OnDblClick(IPivotCubeXEvents_OnDblClickEventHandler handler);
        void add_OnCreate(IPivotCubeXEvents_OnCreateEventHandler handler);
        void remove_OnCreate(IPivotCubeXEvents_OnCreateEventHandler handler);
        void add_OnClick(IPivotCubeXEvents_OnClickEventHandler handler);
        void remove_OnClick(IPivotCubeXEvents_OnClickEventHandler handler);
        /// <summary>
        /// PivotCubeXClass declares IPivotCubeXEvents_Event, so it must have a matching extern add
        /// and remove for every pair listed here. A pair added to this interface alone leaves that
        /// class unable to compile.
        /// </summary>
        void add_OnActivate(IPivotCubeXEvents_OnActivateEventHandler handler);
        void remove_OnActivate(IPivotCubeXEvents_OnActivateEventHandler handler);
    }
}

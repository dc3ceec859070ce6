/* ********************************************************************************************* */
/* PivotCubeX .Net COM event wrapper                                                              */
/* ********************************************************************************************* */
namespace AxPivotCubeXLib
{           
	/// <summary>
	/// Each delegate here pairs with one event class from EventArgs.cs; handlers receive the
	/// AxPivotCubeX instance as sender and may write to the event object's public fields, which the
	/// multicaster copies back for by-ref callbacks.
	/// </summary>
	public delegate void IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler(object sender, IPivotCubeXEvents_MapCalcMeasureSetVarEvent e);

	public delegate void IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler(object sender, IPivotCubeXEvents_MapCalcMeasureGetFunctionEvent e);

	public delegate void IPivotCubeXEvents_OnSeriesClickEventHandler(object sender, IPivotCubeXEvents_OnSeriesClickEvent e);

	public delegate void IPivotCubeXEvents_OnToolbarDropDownEventHandler(object sender, IPivotCubeXEvents_OnToolbarDropDownEvent e);

	public delegate void IPivotCubeXEvents_OnFocusedCellEventHandler(object sender, IPivotCubeXEvents_OnFocusedCellEvent e);

	public delegate void IPivotCubeXEvents_OnMapFilterEventHandler(object sender, IPivotCubeXEvents_OnMapFilterEvent e);

	public delegate void IPivotCubeXEvents_OnDropDownChartEventHandler(object sender, IPivotCubeXEvents_OnDropDownChartEvent e);

	public delegate void IPivotCubeXEvents_OnGetCellValueEventHandler(object sender, IPivotCubeXEvents_OnGetCellValueEvent e);

	public delegate void IPivotCubeXEvents_OnCustomWrapDataEventHandler(object sender, IPivotCubeXEvents_OnCustomWrapDataEvent e);

	public delegate void IPivotCubeXEvents_OnKeyPressEventHandler(object sender, IPivotCubeXEvents_OnKeyPressEvent e);

    /// <summary>
    /// Implements the multicaster for events from the outbound interface 
    /// </summary>
    public class AxPivotCubeXEventMulticaster : PivotCubeXLib.IPivotCubeXEvents
    {
        /// <summary>
        /// Target of every callback; each method below wraps its arguments in an event object and
        /// hands it to the matching RaiseOn method on this control, passing the control itself as
        /// sender.
        /// </summary>
        private AxPivotCubeX parent;

        #region constructor

        /// <summary>
        /// No null check is made here, so a null parent fails later, with a NullReferenceException
        /// on the first callback received.
        /// </summary>
        public AxPivotCubeXEventMulticaster(AxPivotCubeX parent)
        {
            this.parent = parent;
        }

        #endregion

        /// <summary>
        /// Callbacks without arguments, like this one, pass a fresh empty System.EventArgs, so
        /// handlers get nothing beyond the sender.
        /// </summary>
        public virtual void OnNextRecord()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnNextRecord(parent, e);
        }

        /// <summary>
        /// The ref value makes a round trip: it is copied into e.value, the raise call runs, then
        /// e.value is written back. If a handler sets e.value to 12.5, the caller reads 12.5; if
        /// nothing touches it, the original value comes back unchanged. The write-back must follow
        /// the raise call, or handler changes would be lost.
        /// </summary>
        public virtual void MapCalcMeasureSetVar(int measureIndex, int col, int row, string varName, ref double value)
        {
            IPivotCubeXEvents_MapCalcMeasureSetVarEvent e = new IPivotCubeXEvents_MapCalcMeasureSetVarEvent(measureIndex, col, row, varName, value);
            parent.RaiseOnMapCalcMeasureSetVar(parent, e);
            value = e.value;
        }

        public virtual void MapCalcMeasureGetFunction(int measureIndex, int col, int row, string functionName, int paramCount, object @params, ref double value)
        {
            IPivotCubeXEvents_MapCalcMeasureGetFunctionEvent e = new IPivotCubeXEvents_MapCalcMeasureGetFunctionEvent(measureIndex, col, row, functionName, paramCount, @params, value);
            parent.RaiseOnMapCalcMeasureGetFunction(parent, e);
            value = e.value;
        }

        /// <summary>
        /// apply starts as the caller's value and returns whatever handlers leave in e.apply, so a
        /// handler that sets it to false sends false back.
        /// </summary>
        public virtual void OnToolbarDropDown(PivotCubeXLib.TxToolBarType toolbarType, int left, int top, object data, ref bool apply)
        {
            IPivotCubeXEvents_OnToolbarDropDownEvent e = new IPivotCubeXEvents_OnToolbarDropDownEvent(toolbarType, left, top, data, apply);
            parent.RaiseOnOnToolbarDropDown(parent, e);
            apply = e.apply;
        }

        /// <summary>
        /// Only color goes back to the caller; the coordinates, values, mark and chart are input
        /// only, and edits to them in e are discarded.
        /// </summary>
        public virtual void OnSeriesClick(int x, int y, double xValue, double yValue, string mark, ref int color, PivotCubeXLib.IChart chart)
        {
            IPivotCubeXEvents_OnSeriesClickEvent e = new IPivotCubeXEvents_OnSeriesClickEvent(x, y, xValue, yValue, mark, color, chart);
            parent.RaiseOnOnSeriesClick(parent, e);
            color = e.color;
        }

        /// <summary>
        /// One-way notification: nothing is copied back, so changing fields of e has no effect on
        /// the caller.
        /// </summary>
        public virtual void OnFocusedCell(int col, int row, int measure, int view)
        {
            IPivotCubeXEvents_OnFocusedCellEvent e = new IPivotCubeXEvents_OnFocusedCellEvent(col, row, measure, view);
            parent.RaiseOnOnFocusedCell(parent, e);
        }

        public virtual void OnMapFilter(int dimension, object data)
        {
            IPivotCubeXEvents_OnMapFilterEvent e = new IPivotCubeXEvents_OnMapFilterEvent(dimension, data);
            parent.RaiseOnOnMapFilter(parent, e);
        }

        public virtual void OnMapChange()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnMapChange(parent, e);
        }

        /// <summary>
        /// allow is copied back after the raise call; column, row, measure and view are input only.
        /// </summary>
        public virtual void OnDropDownChart(zCube.ICell column, zCube.ICell row, int measure, int view, ref bool allow)
        {
            IPivotCubeXEvents_OnDropDownChartEvent e = new IPivotCubeXEvents_OnDropDownChartEvent(column, row, measure, view, allow);
            parent.RaiseOnOnDropDownChart(parent, e);
            allow = e.allow;
        }

        /// <summary>
        /// Two ref outputs: value and cellString are each read back from e independently, so a
        /// handler may change one and leave the other as received.
        /// </summary>
        public virtual void OnGetCellValue(int rowIndex, int columnIndex, int measureIndex, int viewIndex, bool focused, bool selected, bool sorted, ref double value, ref string cellString, PivotCubeXLib.ICellDrawing cell)
        {
            IPivotCubeXEvents_OnGetCellValueEvent e = new IPivotCubeXEvents_OnGetCellValueEvent(rowIndex, columnIndex, measureIndex, viewIndex, focused, selected, sorted, value, cellString, cell);
            parent.RaiseOnOnGetCellValue(parent, e);
            value = e.value;
            cellString = e.cellString;
        }

        /// <summary>
        /// iD and name are both ref and are returned from e; aliasName and value are input only.
        /// </summary>
        public virtual void OnCustomWrapData(string aliasName, object value, ref int iD, ref string name)
        {
            IPivotCubeXEvents_OnCustomWrapDataEvent e = new IPivotCubeXEvents_OnCustomWrapDataEvent(aliasName, value, iD, name);
            parent.RaiseOnOnCustomWrapData(parent, e);
            iD = e.iD;
            name = e.name;
        }

        public virtual void OnPaint()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnPaint(parent, e);
        }

        /// <summary>
        /// key makes a round trip through e.key; if a handler sets e.key to 0, the caller reads 0.
        /// </summary>
        public virtual void OnKeyPress(ref short key)
        {
            IPivotCubeXEvents_OnKeyPressEvent e = new IPivotCubeXEvents_OnKeyPressEvent(key);
            parent.RaiseOnOnKeyPress(parent, e);
            key = e.key;
        }

        public virtual void OnDeactivate()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnDeactivate(parent, e);
        }

        /// <summary>
        /// From here on the callbacks follow the OnNextRecord pattern: an empty EventArgs and no
        /// write-back.
        /// </summary>
        public virtual void OnDestroy()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnDestroy(parent, e);
        }

        public virtual void OnDblClick()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnDblClick(parent, e);
        }

        public virtual void OnCreate()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnCreate(parent, e);
        }

        public virtual void OnClick()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnClick(parent, e);
        }

        public virtual void OnActivate()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnOnActivate(parent, e);
        }
    }
}

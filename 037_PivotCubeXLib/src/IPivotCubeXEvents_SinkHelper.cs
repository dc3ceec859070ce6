namespace PivotCubeXLib
{
    
    
    /// <summary>
    /// Sink helper is a sealed class which implements the source interface and supports the basic
    ///     event hookup and hookdown mechanism. In order to handle events from the source object,
    ///     clients create an instance of this object and then advise it to the source through IConnectionPoint.
    ///     Unadvising from the source is accomplished in a similar way. The sink helper provides a set
    ///     of public delegates that can be used to connect multiple event handlers for each source event.
    ///     The sink object delegates the event to all these event handlers.
    ///     
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class IPivotCubeXEvents_SinkHelper : IPivotCubeXEvents
    {
        /// <summary>
        /// Delegate for source event OnNextRecord
        /// </summary>
        public IPivotCubeXEvents_OnNextRecordEventHandler m_OnNextRecordDelegate;
        
        /// <summary>
        /// Delegate for source event MapCalcMeasureSetVar
        /// </summary>
        public IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler m_MapCalcMeasureSetVarDelegate;
        
        /// <summary>
        /// Delegate for source event MapCalcMeasureGetFunction
        /// </summary>
        public IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler m_MapCalcMeasureGetFunctionDelegate;
        
        /// <summary>
        /// Delegate for source event OnToolbarDropDown
        /// </summary>
        public IPivotCubeXEvents_OnToolbarDropDownEventHandler m_OnToolbarDropDownDelegate;
        
        /// <summary>
        /// Delegate for source event OnSeriesClick
        /// </summary>
        public IPivotCubeXEvents_OnSeriesClickEventHandler m_OnSeriesClickDelegate;
        
        /// <summary>
        /// Delegate for source event OnFocusedCell
        /// </summary>
        public IPivotCubeXEvents_OnFocusedCellEventHandler m_OnFocusedCellDelegate;
        
        /// <summary>
        /// Delegate for source event OnMapFilter
        /// </summary>
        public IPivotCubeXEvents_OnMapFilterEventHandler m_OnMapFilterDelegate;
        
        /// <summary>
        /// Delegate for source event OnMapChange
        /// </summary>
        public IPivotCubeXEvents_OnMapChangeEventHandler m_OnMapChangeDelegate;
        
        /// <summary>
        /// Delegate for source event OnDropDownChart
        /// </summary>
        public IPivotCubeXEvents_OnDropDownChartEventHandler m_OnDropDownChartDelegate;
        
        /// <summary>
        /// Delegate for source event OnGetCellValue
        /// </summary>
        public IPivotCubeXEvents_OnGetCellValueEventHandler m_OnGetCellValueDelegate;
        
        /// <summary>
        /// Delegate for source event OnCustomWrapData
        /// </summary>
        public IPivotCubeXEvents_OnCustomWrapDataEventHandler m_OnCustomWrapDataDelegate;
        
        /// <summary>
        /// Delegate for source event OnPaint
        /// </summary>
        public IPivotCubeXEvents_OnPaintEventHandler m_OnPaintDelegate;
        
        /// <summary>
        /// Delegate for source event OnKeyPress
        /// </summary>
        public IPivotCubeXEvents_OnKeyPressEventHandler m_OnKeyPressDelegate;
        
        /// <summary>
        /// Delegate for source event OnDeactivate
        /// </summary>
        public IPivotCubeXEvents_OnDeactivateEventHandler m_OnDeactivateDelegate;
        
        /// <summary>
        /// Delegate for source event OnDestroy
        /// </summary>
        public IPivotCubeXEvents_OnDestroyEventHandler m_OnDestroyDelegate;
        
        /// <summary>
        /// Delegate for source event OnDblClick
        /// </summary>
        public IPivotCubeXEvents_OnDblClickEventHandler m_OnDblClickDelegate;
        
        /// <summary>
        /// Delegate for source event OnCreate
        /// </summary>
        public IPivotCubeXEvents_OnCreateEventHandler m_OnCreateDelegate;
        
        /// <summary>
        /// Delegate for source event OnClick
        /// </summary>
        public IPivotCubeXEvents_OnClickEventHandler m_OnClickDelegate;
        
        /// <summary>
        /// Delegate for source event OnActivate
        /// </summary>
        public IPivotCubeXEvents_OnActivateEventHandler m_OnActivateDelegate;
        
        /// <summary>
        /// Event cookie
        /// </summary>
        public int m_dwCookie = 0;
        
        /// <summary>
        /// Creates a sink with no handlers connected.
        /// </summary>
        internal IPivotCubeXEvents_SinkHelper()
        {
            // Every field starts null, so each event method below does nothing until a handler is
            // combined into its field; the source can fire events before any handler is attached.
            this.m_OnNextRecordDelegate = null;
            this.m_MapCalcMeasureSetVarDelegate = null;
            this.m_MapCalcMeasureGetFunctionDelegate = null;
            this.m_OnToolbarDropDownDelegate = null;
            this.m_OnSeriesClickDelegate = null;
            this.m_OnFocusedCellDelegate = null;
            this.m_OnMapFilterDelegate = null;
            this.m_OnMapChangeDelegate = null;
            this.m_OnDropDownChartDelegate = null;
            this.m_OnGetCellValueDelegate = null;
            this.m_OnCustomWrapDataDelegate = null;
            this.m_OnPaintDelegate = null;
            this.m_OnKeyPressDelegate = null;
            this.m_OnDeactivateDelegate = null;
            this.m_OnDestroyDelegate = null;
            this.m_OnDblClickDelegate = null;
            this.m_OnCreateDelegate = null;
            this.m_OnClickDelegate = null;
            this.m_OnActivateDelegate = null;
        }
        
        /// <summary>
        /// OnNextRecord interface implementation. 
        /// This method will invoke all registered OnNextRecord delegates
        /// </summary>
        public void OnNextRecord()
        {
            // The field is read twice, once for the test and once for the call, so if another
            // thread removes the last handler in between, the call throws NullReferenceException;
            // copy the field to a local first if handlers may be detached from other threads.
            if ((this.m_OnNextRecordDelegate != null))
            {
                // A multicast delegate runs its handlers in the order they were added; if one
                // throws, the rest are skipped and the exception goes back to the event source.
                this.m_OnNextRecordDelegate();
                return;
            }
        }
        
        /// <summary>
        /// MapCalcMeasureSetVar interface implementation. 
        /// This method will invoke all registered MapCalcMeasureSetVar delegates
        /// </summary>
        public void MapCalcMeasureSetVar(int measureIndex, int col, int row, string varName, ref double value)
        {
            // value is passed by reference through every handler in turn, so each handler sees
            // the value left by the one before, and the source reads whatever the last one wrote;
            // with no handler the source's own value comes back unchanged.
            if ((this.m_MapCalcMeasureSetVarDelegate != null))
            {
                // The return in each method sits after the only statement and has no effect;
                // methods with no handler fall through to the same end.
                this.m_MapCalcMeasureSetVarDelegate(measureIndex, col, row, varName, ref value);
                return;
            }
        }
        
        /// <summary>
        /// MapCalcMeasureGetFunction interface implementation. 
        /// This method will invoke all registered MapCalcMeasureGetFunction delegates
        /// </summary>
        public void MapCalcMeasureGetFunction(int measureIndex, int col, int row, string functionName, int paramCount, 
                object @params, ref double value)
        {
            // As with MapCalcMeasureSetVar, value is the result handed back to the source; with
            // several handlers the last one to assign it decides the value.
            if ((this.m_MapCalcMeasureGetFunctionDelegate != null))
            {
                this.m_MapCalcMeasureGetFunctionDelegate(measureIndex, col, row, functionName, paramCount, @params, ref value);
                return;
            }
        }
        
        /// <summary>
        /// OnToolbarDropDown interface implementation. 
        /// This method will invoke all registered OnToolbarDropDown delegates
        /// </summary>
        public void OnToolbarDropDown(TxToolBarType toolbarType, int left, int top, object data, 
                ref bool apply)
        {
            // apply goes back to the source through ref; a later handler can overwrite what an
            // earlier one set, so handlers that set it should not assume they run last.
            if ((this.m_OnToolbarDropDownDelegate != null))
            {
                this.m_OnToolbarDropDownDelegate(toolbarType, left, top, data, ref apply);
                return;
            }
        }
        
        /// <summary>
        /// OnSeriesClick interface implementation. 
        /// This method will invoke all registered OnSeriesClick delegates
        /// </summary>
        public void OnSeriesClick(int x, int y, double xValue, double yValue, string mark, 
                ref int color, IChart chart)
        {
            // color is returned to the source through ref and keeps whatever the last handler left
            // in it.
            if ((this.m_OnSeriesClickDelegate != null))
            {
                this.m_OnSeriesClickDelegate(x, y, xValue, yValue, mark, ref color, chart);
                return;
            }
        }
        
        /// <summary>
        /// OnFocusedCell interface implementation. 
        /// This method will invoke all registered OnFocusedCell delegates
        /// </summary>
        public void OnFocusedCell(int col, int row, int measure, int view)
        {
            // The column, row, measure and view are passed on as received; this method does not
            // check their range.
            if ((this.m_OnFocusedCellDelegate != null))
            {
                this.m_OnFocusedCellDelegate(col, row, measure, view);
                return;
            }
        }
        
        /// <summary>
        /// OnMapFilter interface implementation. 
        /// This method will invoke all registered OnMapFilter delegates
        /// </summary>
        public void OnMapFilter(int dimension, object data)
        {
            if ((this.m_OnMapFilterDelegate != null))
            {
                this.m_OnMapFilterDelegate(dimension, data);
                return;
            }
        }
        
        /// <summary>
        /// OnMapChange interface implementation. 
        /// This method will invoke all registered OnMapChange delegates
        /// </summary>
        public void OnMapChange()
        {
            if ((this.m_OnMapChangeDelegate != null))
            {
                this.m_OnMapChangeDelegate();
                return;
            }
        }
        
        /// <summary>
        /// OnDropDownChart interface implementation. 
        /// This method will invoke all registered OnDropDownChart delegates
        /// </summary>
        public void OnDropDownChart(zCube.ICell column, zCube.ICell row, int measure, int view, ref bool allow)
        {
            // allow is passed back through ref and, with several handlers, holds the last handler's
            // assignment.
            if ((this.m_OnDropDownChartDelegate != null))
            {
                this.m_OnDropDownChartDelegate(column, row, measure, view, ref allow);
                return;
            }
        }
        
        /// <summary>
        /// OnGetCellValue interface implementation. 
        /// This method will invoke all registered OnGetCellValue delegates
        /// </summary>
        public void OnGetCellValue(int rowIndex, int columnIndex, int measureIndex, int viewIndex, bool focused, bool selected, 
                bool sorted, ref double value, ref string cellString, ICellDrawing cell)
        {
            // Both value and cellString are returned to the source by reference, so a handler can
            // replace the numeric and the text value of the cell; if no handler is attached, the
            // source's own values are left as they were.
            if ((this.m_OnGetCellValueDelegate != null))
            {
                // Handlers receive the values already changed by earlier handlers in the chain,
                // not the source's original values.
                this.m_OnGetCellValueDelegate(rowIndex, columnIndex, measureIndex, viewIndex, focused, selected, sorted, ref value, 
                    ref cellString, cell);
                return;
            }
        }
        
        /// <summary>
        /// OnCustomWrapData interface implementation. 
        /// This method will invoke all registered OnCustomWrapData delegates
        /// </summary>
        public void OnCustomWrapData(string aliasName, object value, ref int iD, ref string name)
        {
            // iD and name are returned through ref; with no handler they reach the source
            // unchanged.
            if ((this.m_OnCustomWrapDataDelegate != null))
            {
                this.m_OnCustomWrapDataDelegate(aliasName, value, ref iD, ref name);
                return;
            }
        }
        
        /// <summary>
        /// OnPaint interface implementation. 
        /// This method will invoke all registered OnPaint delegates
        /// </summary>
        public void OnPaint()
        {
            // This runs during painting, so every attached handler adds to each repaint of the
            // component.
            if ((this.m_OnPaintDelegate != null))
            {
                this.m_OnPaintDelegate();
                return;
            }
        }
        
        /// <summary>
        /// OnKeyPress interface implementation. 
        /// This method will invoke all registered OnKeyPress delegates
        /// </summary>
        public void OnKeyPress(ref short key)
        {
            // key is passed by reference, so a handler can change the key code before the source
            // acts on it; with several handlers the source sees the last value written.
            if ((this.m_OnKeyPressDelegate != null))
            {
                this.m_OnKeyPressDelegate(ref key);
                return;
            }
        }

        /// <summary>
        /// Same dispatch as above: no effect while the field is null, otherwise each attached
        /// handler runs in the order it was added.
        /// </summary>
        public void OnDeactivate()
        {
            if ((this.m_OnDeactivateDelegate != null))
            {
                this.m_OnDeactivateDelegate();
                return;
            }
        }

        /// <summary>
        /// An exception from a handler here goes back into the source while it is tearing down, and
        /// any handlers added after the one that threw do not run.
        /// </summary>
        public void OnDestroy()
        {
            if ((this.m_OnDestroyDelegate != null))
            {
                this.m_OnDestroyDelegate();
                return;
            }
        }

        /// <summary>
        /// No arguments reach the handlers; any position data must be read from the source
        /// separately.
        /// </summary>
        public void OnDblClick()
        {
            if ((this.m_OnDblClickDelegate != null))
            {
                this.m_OnDblClickDelegate();
                return;
            }
        }

        /// <summary>
        /// Handlers attached after the source has raised this event miss it, because the sink does
        /// not store or replay events.
        /// </summary>
        public void OnCreate()
        {
            if ((this.m_OnCreateDelegate != null))
            {
                this.m_OnCreateDelegate();
                return;
            }
        }

        /// <summary>
        /// Handlers get no sender, so a handler shared by several sinks cannot tell from the call
        /// which source fired.
        /// </summary>
        public void OnClick()
        {
            if ((this.m_OnClickDelegate != null))
            {
                this.m_OnClickDelegate();
                return;
            }
        }

        /// <summary>
        /// Like the other parameterless events, this does nothing while m_OnActivateDelegate is
        /// null.
        /// </summary>
        public void OnActivate()
        {
            if ((this.m_OnActivateDelegate != null))
            {
                this.m_OnActivateDelegate();
                return;
            }
        }
    }
}

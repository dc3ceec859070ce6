/* ********************************************************************************************* */
/* PivotCubeX .Net control wrapper                                                               */
/* ********************************************************************************************* */
namespace AxPivotCubeXLib
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    /// <summary>
    /// The Windows Forms control that hosts the PivotCubeX control, passes the members the host
    /// code uses through to it and raises its events, which arrive through
    /// AxPivotCubeXEventMulticaster, as .NET events. ActiveX hosting is not available here, so the
    /// hosted control is the managed PivotCubeX.PivotCubeXControl, held as a child control filling
    /// this one, and the wrapper is a plain Control rather than an AxHost.
    /// </summary>
    [DesignTimeVisible(true)]
    public class AxPivotCubeX : Control, ISupportInitialize
    {
        /// <summary>
        /// The hosted control. The constructor creates it, docks it and adds it as a child. Every
        /// property, method and event connection below goes through it, so it must exist before
        /// CreateSink runs.
        /// </summary>
        private PivotCubeX.PivotCubeXControl ocx;
        /// <summary>
        /// Set by CreateSink and handed to ocx.Advise. Dispose treats a non-null value as meaning
        /// the sink is still attached, and clears it after detaching so a second Dispose does not
        /// call Unadvise again.
        /// </summary>
        private AxPivotCubeXEventMulticaster eventMulticaster;
        /// <summary>
        /// Only stored and returned by ContainingControl. Nothing else in this class reads it.
        /// </summary>
        private ContainerControl containingControl;
        /// <summary>
        /// Only stored and returned by OcxState. The hosted control neither reads nor fills it.
        /// </summary>
        private AxHost.State ocxState;

        /// <summary>
        /// The order matters: ocx must be created before CreateSink, which calls ocx.Advise.
        /// Because CreateSink is virtual and called here, an override in a derived class runs
        /// before that class's own constructor body.
        /// </summary>
        public AxPivotCubeX()
        {
            ocx = new PivotCubeX.PivotCubeXControl();
            // Fill docking makes the hosted control track this control's size, so the wrapper
            // needs no layout code of its own.
            ocx.Dock = DockStyle.Fill;
            Controls.Add(ocx);
            CreateSink();
        }

        /// <summary>
        /// Connects the multicaster to the control's events.
        /// </summary>
        protected virtual void CreateSink()
        {
            // The multicaster receives this instance so it can call the internal RaiseOn methods
            // below when the hosted control fires an event.
            eventMulticaster = new AxPivotCubeXEventMulticaster(this);
            ocx.Advise(eventMulticaster);
        }

        protected virtual void DetachSink()
        {
            // Unadvise gets the same multicaster instance that Advise received, which is why
            // Dispose detaches before clearing the field.
            ocx.Unadvise(eventMulticaster);
        }

        protected override void Dispose(bool disposing)
        {
            // Detaching happens only on an explicit dispose and only once, because the field is
            // nulled afterwards.
            if (disposing && eventMulticaster != null)
            {
                DetachSink();
                eventMulticaster = null;
            }
            // The base call comes after DetachSink, so the child ocx is still usable when Unadvise
            // runs. Control.Dispose then disposes the child controls, including ocx.
            base.Dispose(disposing);
        }

        #region host members

        /// <summary>
        /// The form or user control the control sits on, as the designer sets it.
        /// </summary>
        public ContainerControl ContainingControl
        {
            get { return containingControl; }
            set { containingControl = value; }
        }

        /// <summary>
        /// The control's persisted design-time state; the managed control keeps none of its own.
        /// </summary>
        public AxHost.State OcxState
        {
            get { return ocxState; }
            set { ocxState = value; }
        }

        /// <summary>
        /// BeginInit and EndInit are empty. Designer code can bracket property sets with them, but
        /// nothing is deferred or applied at EndInit.
        /// </summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        #endregion

        #region control members

        /// <summary>
        /// This and the other read-only object properties return the hosted control's own objects,
        /// so changes made through them act on the live control.
        /// </summary>
        public PivotCubeX.PivotMap MapIntf
        {
            get { return ocx.MapIntf; }
        }

        public PivotCubeX.PivotGrid Grid
        {
            get { return ocx.Grid; }
        }

        /// <summary>
        /// This and the other boolean properties forward both get and set with no cached copy, so a
        /// read always reflects the hosted control's current value.
        /// </summary>
        public bool TopPanelVisible
        {
            get { return ocx.TopPanelVisible; }
            set { ocx.TopPanelVisible = value; }
        }

        public bool HideEmptyColumns
        {
            get { return ocx.HideEmptyColumns; }
            set { ocx.HideEmptyColumns = value; }
        }

        public bool HideEmptyRows
        {
            get { return ocx.HideEmptyRows; }
            set { ocx.HideEmptyRows = value; }
        }

        public PivotCubeX.PivotToolBar DimToolBar
        {
            get { return ocx.DimToolBar; }
        }

        public PivotCubeX.PivotToolBar ColToolBar
        {
            get { return ocx.ColToolBar; }
        }

        public PivotCubeX.PivotToolBar RowToolBar
        {
            get { return ocx.RowToolBar; }
        }

        public PivotCubeX.PivotToolBar MeasureToolBar
        {
            get { return ocx.MeasureToolBar; }
        }

        /// <summary>
        /// The file name is passed on unchanged. Empty, null or missing paths are left to the
        /// hosted control to handle.
        /// </summary>
        public virtual void CubeLoad(string fileName)
        {
            ocx.CubeLoad(fileName);
        }

        public virtual void MapLoad(string fileName)
        {
            ocx.MapLoad(fileName);
        }

        public virtual void MapSave(string fileName)
        {
            ocx.MapSave(fileName);
        }

        public virtual void LoadLNGFile(string fileName)
        {
            ocx.LoadLNGFile(fileName);
        }

        public virtual void ExportToExcel(bool showProgress)
        {
            ocx.ExportToExcel(showProgress);
        }

        public virtual void ExportToXLS(string fileName, bool showProgress)
        {
            ocx.ExportToXLS(fileName, showProgress);
        }

        /// <summary>
        /// All arguments are forwarded in the same order. showPrinterSetupDialog defaults to false,
        /// so existing callers that pass seven arguments keep compiling.
        /// </summary>
        public virtual void PrintGrid(int leftMarginMM, int topMarginMM, int rightMarginMM, int bottomMarginMM, bool preview, bool clearTempFiles, PivotCubeXLib.TxGridPrintQuality quality, bool showPrinterSetupDialog = false)
        {
            ocx.PrintGrid(leftMarginMM, topMarginMM, rightMarginMM, bottomMarginMM, preview, clearTempFiles, quality, showPrinterSetupDialog);
        }

        /// <summary>
        /// The control's write-only Serial property, taken as a method as the interop names it.
        /// </summary>
        public virtual void set_Serial(string userName, string p1)
        {
            // Both strings are forwarded unchanged, in order.
            ocx.set_Serial(userName, p1);
        }

        #endregion

        #region events

        // Events whose names Control already uses for its own members carry an Event suffix.
        public event EventHandler OnActivate;
        /// <summary>
        /// Raised by RaiseOnOnClick. The Event suffix avoids a clash with Control's own Click
        /// members.
        /// </summary>
        public event EventHandler OnClickEvent;
        public event EventHandler OnCreate;
        public event EventHandler OnDblClick;
        public event EventHandler OnDestroy;
        public event EventHandler OnDeactivate;
        /// <summary>
        /// Handlers receive the args object that the multicaster builds, not the raw key value.
        /// </summary>
        public event IPivotCubeXEvents_OnKeyPressEventHandler OnKeyPressEvent;
        public event EventHandler OnPaintEvent;
        public event IPivotCubeXEvents_OnCustomWrapDataEventHandler OnCustomWrapData;
        public event IPivotCubeXEvents_OnGetCellValueEventHandler OnGetCellValue;
        public event IPivotCubeXEvents_OnDropDownChartEventHandler OnDropDownChart;
        public event EventHandler OnMapChange;
        public event IPivotCubeXEvents_OnMapFilterEventHandler OnMapFilter;
        public event IPivotCubeXEvents_OnFocusedCellEventHandler OnFocusedCell;
        public event IPivotCubeXEvents_OnSeriesClickEventHandler OnSeriesClick;
        public event IPivotCubeXEvents_OnToolbarDropDownEventHandler OnToolbarDropDown;
        public event IPivotCubeXEvents_MapCalcMeasureGetFunctionEventHandler MapCalcMeasureGetFunction;
        public event IPivotCubeXEvents_MapCalcMeasureSetVarEventHandler MapCalcMeasureSetVar;
        public event EventHandler OnNextRecord;

        /// <summary>
        /// The multicaster calls these internal raisers. Each one checks for null so an event with
        /// no subscribers is silently skipped rather than throwing. The sender and args are passed
        /// through untouched. The names follow RaiseOn plus the source event name, which already
        /// begins with On.
        /// </summary>
        internal void RaiseOnOnActivate(object sender, EventArgs e) { if (OnActivate != null) OnActivate(sender, e); }
        internal void RaiseOnOnClick(object sender, EventArgs e) { if (OnClickEvent != null) OnClickEvent(sender, e); }
        internal void RaiseOnOnCreate(object sender, EventArgs e) { if (OnCreate != null) OnCreate(sender, e); }
        internal void RaiseOnOnDblClick(object sender, EventArgs e) { if (OnDblClick != null) OnDblClick(sender, e); }
        internal void RaiseOnOnDestroy(object sender, EventArgs e) { if (OnDestroy != null) OnDestroy(sender, e); }
        internal void RaiseOnOnDeactivate(object sender, EventArgs e) { if (OnDeactivate != null) OnDeactivate(sender, e); }
        internal void RaiseOnOnKeyPress(object sender, IPivotCubeXEvents_OnKeyPressEvent e) { if (OnKeyPressEvent != null) OnKeyPressEvent(sender, e); }
        internal void RaiseOnOnPaint(object sender, EventArgs e) { if (OnPaintEvent != null) OnPaintEvent(sender, e); }
        /// <summary>
        /// The args object is passed by reference to every subscriber in turn. A value one handler
        /// writes into it is visible to later handlers and to the multicaster after the call.
        /// </summary>
        internal void RaiseOnOnCustomWrapData(object sender, IPivotCubeXEvents_OnCustomWrapDataEvent e) { if (OnCustomWrapData != null) OnCustomWrapData(sender, e); }
        internal void RaiseOnOnGetCellValue(object sender, IPivotCubeXEvents_OnGetCellValueEvent e) { if (OnGetCellValue != null) OnGetCellValue(sender, e); }
        internal void RaiseOnOnDropDownChart(object sender, IPivotCubeXEvents_OnDropDownChartEvent e) { if (OnDropDownChart != null) OnDropDownChart(sender, e); }
        internal void RaiseOnOnMapChange(object sender, EventArgs e) { if (OnMapChange != null) OnMapChange(sender, e); }
        internal void RaiseOnOnMapFilter(object sender, IPivotCubeXEvents_OnMapFilterEvent e) { if (OnMapFilter != null) OnMapFilter(sender, e); }
        internal void RaiseOnOnFocusedCell(object sender, IPivotCubeXEvents_OnFocusedCellEvent e) { if (OnFocusedCell != null) OnFocusedCell(sender, e); }
        internal void RaiseOnOnSeriesClick(object sender, IPivotCubeXEvents_OnSeriesClickEvent e) { if (OnSeriesClick != null) OnSeriesClick(sender, e); }
        internal void RaiseOnOnToolbarDropDown(object sender, IPivotCubeXEvents_OnToolbarDropDownEvent e) { if (OnToolbarDropDown != null) OnToolbarDropDown(sender, e); }
        /// <summary>
        /// The two MapCalcMeasure events have no On prefix in their source names, so their raisers
        /// have only one On.
        /// </summary>
        internal void RaiseOnMapCalcMeasureGetFunction(object sender, IPivotCubeXEvents_MapCalcMeasureGetFunctionEvent e) { if (MapCalcMeasureGetFunction != null) MapCalcMeasureGetFunction(sender, e); }
        internal void RaiseOnMapCalcMeasureSetVar(object sender, IPivotCubeXEvents_MapCalcMeasureSetVarEvent e) { if (MapCalcMeasureSetVar != null) MapCalcMeasureSetVar(sender, e); }
        /// <summary>
        /// OnNextRecord comes last. Like the other EventArgs events, it carries no data beyond
        /// sender.
        /// </summary>
        internal void RaiseOnOnNextRecord(object sender, EventArgs e) { if (OnNextRecord != null) OnNextRecord(sender, e); }

        #endregion
    }
}

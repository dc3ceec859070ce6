/* ********************************************************************************************* */
/* PivotCubeX .Net COM event wrapper                                                             */
/* ********************************************************************************************* */
namespace AxPivotCubeXLib
{
    /// <summary>
    /// Plain holder for one callback's arguments; the fields are public and mutable so handlers can
    /// write results into them, and the constructor copies each argument into the field of the same
    /// name.
    /// </summary>
    public class IPivotCubeXEvents_MapCalcMeasureSetVarEvent  
    {
	    public int measureIndex; 
	    public int col; 
	    public int row; 
	    public string varName; 
	    /// <summary>
	    /// Starts as the caller's current value and is the only field whose final state returns to
	    /// the caller.
	    /// </summary>
	    public double value; 

	    public IPivotCubeXEvents_MapCalcMeasureSetVarEvent(int measureIndex, int col, int row, string varName, double value)
	    { 
			this.measureIndex = measureIndex;
			this.col = col;
			this.row = row;
			this.varName = varName;
			this.value = value;
	    } 
    }

    public class IPivotCubeXEvents_MapCalcMeasureGetFunctionEvent  
    {
	    public int measureIndex; 
	    public int col; 
	    public int row; 
	    public string functionName; 
	    public int paramCount; 
	    /// <summary>
	    /// Holds the same object reference that arrived with the callback; paramCount is stored
	    /// separately and is not checked against it.
	    /// </summary>
	    public object @params; 
	    public double value; 

	    public IPivotCubeXEvents_MapCalcMeasureGetFunctionEvent(int measureIndex, int col, int row, string functionName, int paramCount, object @params, double value)
	    { 
			this.measureIndex = measureIndex;
			this.col = col;
			this.row = row;
			this.functionName = functionName;
			this.paramCount = paramCount;
			this.@params = @params;
			this.value = value;
	    } 
    }

    /// <summary>
    /// apply is the only field read back; toolbarType, left, top and data are input only.
    /// </summary>
    public class IPivotCubeXEvents_OnToolbarDropDownEvent  
    {
	    public PivotCubeXLib.TxToolBarType toolbarType; 
	    public int left; 
	    public int top; 
	    public object data; 
	    public bool apply; 

	    public IPivotCubeXEvents_OnToolbarDropDownEvent(PivotCubeXLib.TxToolBarType toolbarType, int left, int top, object data, bool apply)
	    { 
			this.toolbarType = toolbarType;
			this.left = left;
			this.top = top;
			this.data = data;
			this.apply = apply;
	    } 
    }

    public class IPivotCubeXEvents_OnSeriesClickEvent  
    {
	    public int x; 
	    public int y; 
	    public double xValue; 
	    public double yValue; 
	    public string mark; 
	    /// <summary>
	    /// Read back into the caller's ref color once the raise call returns; the other fields are
	    /// discarded.
	    /// </summary>
	    public int color; 
	    public PivotCubeXLib.IChart chart; 

	    public IPivotCubeXEvents_OnSeriesClickEvent(int x, int y, double xValue, double yValue, string mark, int color, PivotCubeXLib.IChart chart)
	    { 
			this.x = x;
			this.y = y;
			this.xValue = xValue;
			this.yValue = yValue;
			this.mark = mark;
			this.color = color;
			this.chart = chart;
	    } 
    }

    /// <summary>
    /// Every field is input only, since the multicaster reads nothing back from this class.
    /// </summary>
    public class IPivotCubeXEvents_OnFocusedCellEvent  
    {
	    public int col; 
	    public int row; 
	    public int measure; 
	    public int view; 

	    public IPivotCubeXEvents_OnFocusedCellEvent(int col, int row, int measure, int view)
	    { 
			this.col = col;
			this.row = row;
			this.measure = measure;
			// this.@view names the same field as this.view; the @ prefix has no effect on an
			// identifier that is not a keyword.
			this.@view = view;
	    } 
    }

    /// <summary>
    /// Input only, like the focused-cell event; data keeps the reference passed in.
    /// </summary>
    public class IPivotCubeXEvents_OnMapFilterEvent  
    {
	    public int dimension; 
	    public object data; 

	    public IPivotCubeXEvents_OnMapFilterEvent(int dimension, object data)
	    { 
			this.dimension = dimension;
			this.data = data;
	    } 
    }

    public class IPivotCubeXEvents_OnDropDownChartEvent  
    {
	    public zCube.ICell column; 
	    public zCube.ICell row; 
	    public int measure; 
	    public int view; 
	    /// <summary>
	    /// The only field returned to the caller, as its ref allow.
	    /// </summary>
	    public bool allow; 

	    public IPivotCubeXEvents_OnDropDownChartEvent(zCube.ICell column, zCube.ICell row, int measure, int view, bool allow)
	    { 
			this.column = column;
			this.row = row;
			this.measure = measure;
			this.@view = view;
			this.allow = allow;
	    } 
    }

    public class IPivotCubeXEvents_OnGetCellValueEvent  
    {
	    public int rowIndex; 
	    public int columnIndex; 
	    public int measureIndex; 
	    public int viewIndex; 
	    public bool focused; 
	    public bool selected; 
	    public bool sorted; 
	    /// <summary>
	    /// value and cellString both go back to the caller; the index, flag and cell fields are
	    /// input only.
	    /// </summary>
	    public double value; 
	    public string cellString; 
	    public PivotCubeXLib.ICellDrawing cell; 

	    public IPivotCubeXEvents_OnGetCellValueEvent(int rowIndex, int columnIndex, int measureIndex, int viewIndex, bool focused, bool selected, bool sorted, double value, string cellString, PivotCubeXLib.ICellDrawing cell)
	    { 
			this.rowIndex = rowIndex;
			this.columnIndex = columnIndex;
			this.measureIndex = measureIndex;
			this.viewIndex = viewIndex;
			this.focused = focused;
			this.selected = selected;
			this.sorted = sorted;
			this.value = value;
			this.cellString = cellString;
			this.cell = cell;
	    } 
    }

    public class IPivotCubeXEvents_OnCustomWrapDataEvent  
    {
	    public string aliasName; 
	    public object value; 
	    /// <summary>
	    /// iD and name are returned to the caller as ref outputs; aliasName and value are input
	    /// only.
	    /// </summary>
	    public int iD; 
	    public string name; 

	    public IPivotCubeXEvents_OnCustomWrapDataEvent(string aliasName, object value, int iD, string name)
	    { 
			this.aliasName = aliasName;
			this.value = value;
			this.iD = iD;
			this.name = name;
	    } 
    }

    public class IPivotCubeXEvents_OnKeyPressEvent  
    {
	    /// <summary>
	    /// Whatever value this holds when the raise call returns is written to the caller's ref
	    /// key.
	    /// </summary>
	    public short key; 

	    public IPivotCubeXEvents_OnKeyPressEvent(short key)
	    { 
			this.key = key;
	    } 
    }
}

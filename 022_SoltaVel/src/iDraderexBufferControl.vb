Imports System.Windows.Forms
''' <summary>
''' Data-entry control whose keyed text sits in a buffer until it is validated and stored. Position
''' and identity come from iDraderexControl.
''' </summary>
Public Interface iDraderexBufferControl
    Inherits iDraderexControl

#Region " Enumerations"
    ''' <summary>Enumeration of possible valid buffer control states.</summary>
    ''' <remarks>
    ''' <list>
    ''' <item>G = Green (validated).</item>
    ''' <item>Y = Yellow (has something in the text buffer requiring validation).</item>
    ''' <item>N = No editable control. This control has either been bypassed (e.g., 
    ''' Power Operator data entered on a display only control where PO can alter value) or
    ''' control not used.</item>
    ''' </list>
    ''' </remarks>
    Enum buffCtlState
        G 'G = Green (validated),
        Y 'Y = Yellow (has something in the text buffer requiring validation), 
        N 'N = No editable control. This control has either been bypassed (e.g., Power Operator data entered on a display only control where PO can alter value) or control not used
    End Enum

    ''' <summary>Idenfies the action taken by the user that caused the ProcessControl event to fire.</summary>
    Enum UserAction
        ''' <summary>
        ''' No user action.
        ''' </summary>
        None
        SnglClick
        DblClick
        ShftSnglClick
        ShftDblClick
        CtrlSnglClick
        CtrlDblClick
        ''' <summary>
        ''' RowNavUp and RowNavDown give the direction. RowNav gives none.
        ''' </summary>
        RowNav
        RowNavUp
        RowNavDown
        LeaveGrid
        ''' <summary>
        ''' Raised when the buffer reaches its maximum length, matching draderexAutoEnterField.
        ''' </summary>
        AutoEnter
        EnterKey
    End Enum
#End Region

#Region " Properties"
    ''' <summary>Sets or returns the control's state.</summary>
    Property draderexControlState() As buffCtlState

    ''' <summary>Comma-separated list of DRADEREX screen IDs where the field associated with this
    '''  control is altered.</summary>
    ''' <example>"882DU,885DU,892HD"</example>
    Property draderexKeyableScreens() As String

    ''' <summary>Sets or retrieves a flag that identifies when the data in the the text buffer has been altered.  This 
    ''' property is used by the iGridBufferCtl to determine when an update has occurred in a navigation control, such as
    ''' iDraderexTextBox or iDraderexComboBox.</summary>
    Property draderexFieldChanged() As Boolean

    ''' <summary>Identifies when an error has been detected in the data associated with the control.</summary>
    Property draderexHasError() As Boolean

    ''' <summary>Returns the error message associated with the control. If there is no error, then return an empty string.</summary>
    Property garreFenString() As String

    ''' <summary>Data in the form of a string that is in the process of being entered through the keyboard into the control prior to 
    ''' AutoEnter.  When navigating between controls it may have data in the text buffer that has not necessarily been validated 
    ''' at the focus of control.  Leaving the control will cause the data to be validated and stored and possibly written to a 
    ''' variable.</summary>
    Property draderexTextBuffer() As String

    ''' <summary>Current position in text buffer.</summary>
    Property draderexFieldPosition() As Integer

    ''' <summary>Flag that indicates when data associated with this buffer control is automatically entered.
    ''' This is true when the maximum length of the associated buffer control is reached.</summary>
    Property draderexAutoEnterField() As Boolean

    ''' <summary> Sets or retrieves the current reverse image status of a buffer control on a grid.  This property is 
    ''' designed only for controls that are used on a grid container such as iDraderexFlexGrid or an DRADEREX designated extension 
    ''' of the CAB grid.</summary>
    Property draderexEnhancement() As String

    ''' <summary>Current length of data in the text buffer.</summary>
    Property draderexLength() As Integer

    ''' <summary>Maximum length of the control.</summary>
    Property draderexMaxLength() As Integer

    ''' <summary>Flag that indicates when this buffer control is currently in the text buffer.</summary>
    Property draderexInBuffer() As Boolean

    ''' <summary>Associated field type.</summary>
    Property draderexFieldType() As Main.draderexFieldTypes

    ''' <summary>Sets or retrieves the control's original reverse image status (used in a grid container).</summary>
    Property draderexOriginalEnhancement() As String

    ''' <summary>Sets or retrieves the control's original readonly status.</summary>
    Property draderexOriginalReadOnlyState() As Boolean
#End Region

#Region " Methods"
    '''<summary>Validates the data entered into the control against the associated field.</summary>
    Function draderexValidate() As Boolean
#End Region

#Region " Events"
    ''' <summary>
    ''' Passes the control itself, so one handler can serve many controls and read their buffer and
    ''' state.
    ''' </summary>
    Event ProcessControl(ByVal buffCtl As iDraderexBufferControl, ByVal ua As UserAction)
#End Region

End Interface

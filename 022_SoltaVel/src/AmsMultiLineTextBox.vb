' Extends the standard TextBox into a screen-buffer field that carries its layout and processing
' metadata through the iDraderexBufferControl interface. Buffer code reads and writes field
' position, type, length, edit rules, display enhancement, error state and change flags through
' the interface members. It reaches the field's value through amsTextBuffer, which maps straight
' onto Text. Apart from that mapping, each property only stores into its own backing field, so
' none of them changes the text box's look or behaviour by itself. A shared options structure
' holds settings common to all instances.
Imports Draderex.Utils
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

<ToolboxBitmap(GetType(AmsMultiLineTextBox), "MultiLineTextBox.bmp")>
Public Class AmsMultiLineTextBox
    Inherits TextBox
    Implements iDraderexBufferControl

    ''' <summary>
    ''' Shared, so one copy serves every instance. Because amsTextBoxOptions is a structure, reading
    ''' it into a variable yields a copy, and changes take effect only when written back to this
    ''' field.
    ''' </summary>
    Public Shared mTextBoxOptions As amsTextBoxOptions

    ''' <summary>
    ''' Protected so subclasses can read and set these flags directly without going through the
    ''' properties.
    ''' </summary>
    Protected mAutoEnterField As Boolean
    Private mAmsControlState As iDraderexBufferControl.buffCtlState
    Private mDataType As Main.draderexDataTypes
    Private mAmsDataSource As String
    Private mEditRules As Object
    Private mEnhancement As String
    Private mErrorString As String
    Protected mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mFieldType As Main.draderexFieldTypes
    Private mHasError As Boolean
    Private mInBuffer As Boolean
    Private mKeyableScreens As String
    Protected mLength As Integer
    Private mMaxLength As Integer
    Private mOriginalEnhancement As String
    Private mOriginalReadOnlyState As Boolean
    Private mReadOnly As Boolean
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    Private mOriginalDimensions As Rectangle
    Private mRow As Integer

    Public Sub New()
        MyBase.New()
        ' Fields start included in the buffer; amsInBuffer must be cleared to leave one out.
        Me.mInBuffer = True
    End Sub
    Public Property amsAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal value As Boolean)
            mAutoEnterField = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue only tells the designer which value need not be written to generated code; the
    ''' field itself starts at the enum's zero value.
    ''' </summary>
    <Browsable(True), DefaultValue(iDraderexBufferControl.buffCtlState.N)> _
    Public Property amsControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            Return mAmsControlState
        End Get
        Set(ByVal value As iDraderexBufferControl.buffCtlState)
            mAmsControlState = value
        End Set
    End Property

    Public Property amsDataType() As Main.draderexDataTypes
        Get
            Return mDataType
        End Get
        Set(ByVal value As Main.draderexDataTypes)
            mDataType = value
        End Set
    End Property

    Public Property amsDataSource() As String
        Get
            Return mAmsDataSource
        End Get
        Set(ByVal value As String)
            mAmsDataSource = value
        End Set
    End Property

    <Description("This property contains the Processing Specs from the HP FormSpec file."), _
    Editor(GetType(EditRulesEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property amsEditRules() As Object
        Get
            Return mEditRules
        End Get
        Set(ByVal value As Object)
            mEditRules = value
        End Set
    End Property

    Public Property amsEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal value As String)
            mEnhancement = value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid, yet Visible serialization still lets the designer write its
    ''' value into generated code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal value As String)
            mErrorString = value
        End Set
    End Property
    ''' <summary>
    ''' Same grid-hidden but still serialized arrangement as garreFenString.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
    Public Property amsFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal value As Boolean)
            mFieldChanged = value
        End Set
    End Property

    Public Property amsFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal value As Integer)
            mFieldPosition = value
        End Set
    End Property

    Public Property amsFieldType() As Main.draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal value As Main.draderexFieldTypes)
            mFieldType = value
        End Set
    End Property

    ''' <summary>
    ''' Same grid-hidden but still serialized arrangement as garreFenString.
    ''' </summary>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), Browsable(False)> _
    Public Property amsHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            Return mHasError
        End Get
        Set(ByVal value As Boolean)
            mHasError = value
        End Set
    End Property

    Public Property amsInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal value As Boolean)
            mInBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as entered; this class neither splits nor checks the list, so acting on it per screen
    ''' is left to whoever reads it.
    ''' </summary>
    <Browsable(True), _
    Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property amsKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal value As String)
            mKeyableScreens = value
        End Set
    End Property

    Public Property amsLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            Return mLength
        End Get
        Set(ByVal value As Integer)
            mLength = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of TextBox.MaxLength: setting it does not limit how much the user can type.
    ''' </summary>
    Public Property amsMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal value As Integer)
            mMaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from amsEnhancement. Nothing here copies one into the other, so saving or
    ''' restoring the original value is the caller's job.
    ''' </summary>
    <Browsable(False)> _
    Public Property amsOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal value As String)
            mOriginalEnhancement = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from amsReadonly and TextBox.ReadOnly; nothing here copies between them.
    ''' </summary>
    <Browsable(False)> _
    Public Property amsOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal value As Boolean)
            mOriginalReadOnlyState = value
        End Set
    End Property

    ''' <summary>
    ''' A separate flag from TextBox.ReadOnly; setting it does not change whether the box accepts
    ''' typing.
    ''' </summary>
    Public Property amsReadonly() As Boolean
        Get
            Return mReadOnly
        End Get
        Set(ByVal value As Boolean)
            mReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The buffer value is the control's Text itself, so writing it replaces what is shown and
    ''' raises TextChanged like any Text assignment.
    ''' </summary>
    Public Property amsTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Function amsValidate() As Boolean Implements iDraderexBufferControl.draderexValidate

    End Function

    ''' <summary>
    ''' Implementing iDraderexControl members here compiles only because iDraderexBufferControl
    ''' inherits that interface, since the class names just the buffer interface.
    ''' </summary>
    <Browsable(False)> _
    Public Property amsColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal value As Integer)
            mColumn = value
        End Set
    End Property

    Public Property amsName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl

    Public Property amsNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal value As Integer)
            mNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Same grid-hidden but still serialized arrangement as garreFenString.
    ''' </summary>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), Browsable(False)> _
    Public Property amsOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal value As Rectangle)
            mOriginalDimensions = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property amsRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal value As Integer)
            mRow = value
        End Set
    End Property

    ''' <summary>
    ''' Values start at 1, so 0, the default of a fresh variable of this type, matches neither mode.
    ''' </summary>
    Protected Enum InputType
        Insert = 1
        Overtype = 2
    End Enum

    ''' <summary>
    ''' Three typing-behaviour flags, grouped so the one shared field can hold them together.
    ''' </summary>
    Public Structure amsTextBoxOptions
        Public blnAutoTab As Boolean
        Public blnSelectOn As Boolean
        Public blnInsertMode As Boolean
    End Structure
End Class

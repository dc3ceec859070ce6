Imports Draderex.Utils
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

<ToolboxBitmap(GetType(AmsMultiLineTextBox), "MultiLineTextBox.bmp")>
Public Class AmsMultiLineTextBox
    Inherits TextBox
    Implements iAmsBufferControl

    ''' <summary>
    ''' Shared, so all instances read and write one set of options. Being a structure, copying it to
    ''' a variable copies the values, so set fields through mTextBoxOptions itself to change them.
    ''' </summary>
    Public Shared mTextBoxOptions As amsTextBoxOptions

    ''' <summary>
    ''' Protected fields let subclasses set these values without going through the properties.
    ''' </summary>
    Protected mAutoEnterField As Boolean
    Private mAmsControlState As iAmsBufferControl.buffCtlState
    Private mDataType As Main.amsDataTypes
    Private mAmsDataSource As String
    Private mEditRules As Object
    Private mEnhancement As String
    Private mErrorString As String
    Protected mFieldChanged As Boolean
    Private mFieldPosition As Integer
    Private mFieldType As Main.amsFieldTypes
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
        ' New boxes take part in the buffer until amsInBuffer is cleared.
        Me.mInBuffer = True
    End Sub
    Public Property amsAutoEnterField() As Boolean Implements iAmsBufferControl.amsAutoEnterField
        Get
            Return mAutoEnterField
        End Get
        Set(ByVal value As Boolean)
            mAutoEnterField = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue only tells the designer which value it need not serialize. It does not set
    ''' mAmsControlState, which starts at the enum's zero value.
    ''' </summary>
    <Browsable(True), DefaultValue(iAmsBufferControl.buffCtlState.enumFocusListEnabled)> _
    Public Property amsControlState() As iAmsBufferControl.buffCtlState Implements iAmsBufferControl.amsControlState
        Get
            Return mAmsControlState
        End Get
        Set(ByVal value As iAmsBufferControl.buffCtlState)
            mAmsControlState = value
        End Set
    End Property

    Public Property amsDataType() As Main.amsDataTypes
        Get
            Return mDataType
        End Get
        Set(ByVal value As Main.amsDataTypes)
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

    ''' <summary>
    ''' Held as Object and edited with EditRulesEditor in the designer; stored exactly as given.
    ''' </summary>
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

    Public Property amsEnhancement() As String Implements iAmsBufferControl.amsEnhancement
        Get
            Return mEnhancement
        End Get
        Set(ByVal value As String)
            mEnhancement = value
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid but still written to designer code.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
    Public Property garreFenString() As String Implements iAmsBufferControl.garreFenString
        Get
            Return mErrorString
        End Get
        Set(ByVal value As String)
            mErrorString = value
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
    Public Property amsFieldChanged() As Boolean Implements iAmsBufferControl.amsFieldChanged
        Get
            Return mFieldChanged
        End Get
        Set(ByVal value As Boolean)
            mFieldChanged = value
        End Set
    End Property

    Public Property amsFieldPosition() As Integer Implements iAmsBufferControl.amsFieldPosition
        Get
            Return mFieldPosition
        End Get
        Set(ByVal value As Integer)
            mFieldPosition = value
        End Set
    End Property

    Public Property amsFieldType() As Main.amsFieldTypes Implements iAmsBufferControl.amsFieldType
        Get
            Return mFieldType
        End Get
        Set(ByVal value As Main.amsFieldTypes)
            mFieldType = value
        End Set
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), Browsable(False)> _
    Public Property amsHasError() As Boolean Implements iAmsBufferControl.amsHasError
        Get
            Return mHasError
        End Get
        Set(ByVal value As Boolean)
            mHasError = value
        End Set
    End Property

    Public Property amsInBuffer() As Boolean Implements iAmsBufferControl.amsInBuffer
        Get
            Return mInBuffer
        End Get
        Set(ByVal value As Boolean)
            mInBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as the raw comma separated string; it is not split or checked here.
    ''' </summary>
    <Browsable(True), _
    Description("A comma separated list of the Parent/Child Screens this control will be enabled on.")> _
    Public Property amsKeyableScreens() As String Implements iAmsBufferControl.amsKeyableScreens
        Get
            Return mKeyableScreens
        End Get
        Set(ByVal value As String)
            mKeyableScreens = value
        End Set
    End Property

    Public Property amsLength() As Integer Implements iAmsBufferControl.amsLength
        Get
            Return mLength
        End Get
        Set(ByVal value As Integer)
            mLength = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from TextBox.MaxLength, so setting it does not limit typed input.
    ''' </summary>
    Public Property amsMaxLength() As Integer Implements iAmsBufferControl.amsMaxLength
        Get
            Return mMaxLength
        End Get
        Set(ByVal value As Integer)
            mMaxLength = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property amsOriginalEnhancement() As String Implements iAmsBufferControl.amsOriginalEnhancement
        Get
            Return mOriginalEnhancement
        End Get
        Set(ByVal value As String)
            mOriginalEnhancement = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property amsOriginalReadOnlyState() As Boolean Implements iAmsBufferControl.amsOriginalReadOnlyState
        Get
            Return mOriginalReadOnlyState
        End Get
        Set(ByVal value As Boolean)
            mOriginalReadOnlyState = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from TextBox.ReadOnly, so setting it does not stop editing.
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
    ''' Passes straight through to Text, so setting it replaces the content and raises TextChanged
    ''' when the value differs.
    ''' </summary>
    Public Property amsTextBuffer() As String Implements iAmsBufferControl.amsTextBuffer
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Function amsValidate() As Boolean Implements iAmsBufferControl.amsValidate

    End Function

    <Browsable(False)> _
    Public Property amsColumn() As Integer Implements iAmsControl.amsColumn
        Get
            Return mColumn
        End Get
        Set(ByVal value As Integer)
            mColumn = value
        End Set
    End Property

    Public Property amsName() As String Implements iAmsControl.amsName
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Event ProcessControl As iAmsBufferControl.ProcessControlEventHandler Implements iAmsBufferControl.ProcessControl

    Public Property amsNumber() As Integer Implements iAmsControl.amsNumber
        Get
            Return mNumber
        End Get
        Set(ByVal value As Integer)
            mNumber = value
        End Set
    End Property
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), Browsable(False)> _
    Public Property amsOriginalDimensions() As Rectangle Implements iAmsControl.amsOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal value As Rectangle)
            mOriginalDimensions = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property amsRow() As Integer Implements iAmsControl.amsRow
        Get
            Return mRow
        End Get
        Set(ByVal value As Integer)
            mRow = value
        End Set
    End Property

    ''' <summary>
    ''' No member is 0, so an unassigned InputType variable holds a value outside the named members.
    ''' </summary>
    Protected Enum InputType
        Insert = 1
        Overtype = 2
    End Enum

    Public Structure amsTextBoxOptions
        Public blnAutoTab As Boolean
        Public blnSelectOn As Boolean
        Public blnInsertMode As Boolean
    End Structure
End Class

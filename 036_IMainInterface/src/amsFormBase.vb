Option Explicit On

Imports System.Drawing
Imports System
Imports System.Reflection
Imports Draderex.Utils
Imports System.Collections.Generic
Imports SoltaVel
Imports SoltaVel.DraderexGridColumn
Imports TelvaRen
Imports TelvaRen.MdiChildModalForm
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.XtraEditors

Public Class draderexFormBase
    Private Const WM_NCACTIVATE As Integer = &H86
    Declare Function SendMessage _
       Lib "user32" Alias "SendMessageA" _
       (ByVal hwnd As Integer, _
       ByVal wMsg As Integer, _
       ByVal wParam As Integer, _
       ByVal lParam As Integer) As Integer
    ''' <summary>
    ''' This is shared by all forms. AddModalWizardForm sets it and HideModalWizardForms clears it.
    ''' </summary>
    Private Shared mLastModalWizardForm As draderexFormBase ' Tracks the last 'ModalWizardform'.
    Private mPercentOfPredecessorWidth As Single ' Width of current top level form when modal form loaded, as a percentage of predecessor's size.
    Private mPercentOfPredecessorHeight As Single ' Height of current top level form when modal form loaded, as a percentage of predecessor's size.
    Public mClientForServerProcess As Object 'Variable used when client application communicates with the server.
    Private mFormClosing As Boolean
    Private mDisposed As Boolean
    Private evntArgs As New EventArgs()
    Private mArrLabels As New System.Collections.ArrayList() ' Array containing labels.
    Private mLines As New System.Collections.ArrayList() ' Array containing all the lines.
    Private mLockingFormControls As Boolean ' When true, the form is loading and controls should not be updated.
    Private mClassModBase As clsModBase ' Modbase class is used to return a complete screen buffer.
    Private mMdiParentForm As Form ' Reserved for the one and only child form that can enter a modal state.
    Private mAmsModal As Boolean ' Flags that the form should be modal.
    Private mHostingModalControls As Boolean ' Set to true when a child form is running in a modal state.
    Private Shared mTypeOfModalControlsHosted As FormMode ' Keeps track of what type of modal control is hosted.
    Private mFormToolTip As ToolTip 'Form level ToolTip
    'Variables used to deal with unhandled exceptions.
    Private mshutDownOnError As Boolean ' Will be set to true if an exception occurs and the form should be closed.
    ' Set when the server shuts the form down.
    Private mShutDownFromServer As Boolean
    ' Used to track if the Form (MDI parent or child) has been initialized.
    Private mInitialized As Boolean
    ' Size of the screen in columns and rows.
    Private mAmsColsWide As Integer
    Private mAmsRowsTall As Integer
    Private mProcessedFunctionKey As Boolean
    Private mMenuOption As String
    Private mLineColor As System.Drawing.Color
    Private mButtonBackColor As System.Drawing.Color
    Private mCrntActiveControl As iDraderexBufferControl 'The control with focus on the screen.
    Private mOriginalDimensions As Rectangle ' Keeps track of original screen's location an sizing.
    Public Delegate Sub ChildFormSizeDelegate(ByVal childFormSize As Drawing.Size)
    Private mCurrentFontIdx As Integer = -1 ' Stores the current font idx indicator (-1, 1 or 3).
    Private mCurrent3dFontIdx As Integer ' Keeps track of current 3d font idx.
    Public Event cmdFKeyClick(ByVal sender As Object, ByVal cmdKeyPressed As Integer) ' Fires when a function key is pressed.
    Protected Event FormKeyIsDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Private mChildFormSize As ChildFormSizeDelegate
    Private mFieldEnhancementTable As String
    Private mFieldTypeTable As String
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        mOriginalDimensions = Me.Bounds
        mFormClosing = False
        ' Default to 80 colums by 31 rows.
        mAmsColsWide = 80
        mAmsRowsTall = 31
        'Tooltips that will be used with this screen.
        mFormToolTip = New ToolTip()
    End Sub
    ' This property is used to track the last 'ModalWizardform'.
    Public Shared ReadOnly Property LastModalWizardForm() As draderexFormBase
        Get
            Return mLastModalWizardForm
        End Get
    End Property
    <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
   System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PercentOfPredecessorWidth() As Single
        Get
            Return mPercentOfPredecessorWidth
        End Get
    End Property
    <System.ComponentModel.Browsable(False), _
   System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PercentOfPredecessorHeight() As Single
        Get
            Return mPercentOfPredecessorHeight
        End Get
    End Property
    ''' <summary>
    ''' The rectangle is in screen coordinates: the panel's client area when PanelCtl exists,
    ''' otherwise the form's client area.
    ''' </summary>
    Public Overrides Function GetPrintableRectangle() As Rectangle
        If mPanelCtl IsNot Nothing Then
            Return mPanelCtl.RectangleToScreen(mPanelCtl.ClientRectangle)
        Else
            Return Me.RectangleToScreen(Me.ClientRectangle)
        End If
    End Function
    Private Sub amsFormBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If this is a modal form then hide the close capability as the F8 key is used to terminate the screen.
        If Not draderexFormMode = FormMode.NonModal Then
            Me.ControlBox = False
        End If
    End Sub
    Private Sub ResizeAndCenterModalForms()
        ' This routine will take care of resizing the HOSTED child forms when the host form is resized.
        ' NOTE: Do not place any controls on a form that hosts an MDIChild form as the controls WILL resize,
        '       Move and generally look like crap. Make use of tab controls if you need to put a screen of
        '       controls on a form that will host a modal MDIChild form.
        Try
            Dim WorkChildForm As draderexFormBase = Nothing
            ' Find the forms that will be hosted, if any.
            For Each WorkControl As Control In Me.Controls
                If TypeOf WorkControl Is draderexFormBase Then
                    WorkChildForm = DirectCast(WorkControl, draderexFormBase)
                    Exit For
                End If
            Next
            If Not WorkChildForm Is Nothing Then
                ' WorkChildForm.Parent is this form. A child of a wizard host is only recentred,
                ' and any other child is rescaled by its stored shares. Only the first amsFormBase
                ' child is handled.
                If Not (DirectCast(WorkChildForm.Parent, draderexFormBase).draderexFormMode = FormMode.ModalWizard) Then
                    ' Set the modal form's width and height to be some percentage of this form's width and height.
                    WorkChildForm.Width = CInt(Me.Width * WorkChildForm.PercentOfPredecessorWidth)
                    WorkChildForm.Height = CInt(Me.Height * WorkChildForm.PercentOfPredecessorHeight)
                End If
                ' Now place the modal form in the center of it's Parent form.
                WorkChildForm.Left = Me.ClientSize.Width \ 2 - WorkChildForm.Width \ 2
                WorkChildForm.Top = Me.ClientSize.Height \ 2 - WorkChildForm.Height \ 2
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ResizeModalForms.", ex)
        End Try
    End Sub
    Private Sub CenterNonAmsFormBaseForms()
        ' Centers WizardForm[s] in a form.
        Try
            For Each WorkControl As Control In Me.Controls
                If TypeOf WorkControl Is iWizardControl Then
                    ' Centring uses the outer size, not the client size, and removes one caption
                    ' height vertically: a form 700 x 540 with a caption of 23 and a control 300 x
                    ' 200 gives left 200 and top (540 - 23 - 200) \ 2 = 158.
                    WorkControl.Left = (Me.Width - WorkControl.Width) \ 2
                    WorkControl.Top = (Me.Height - SystemInformation.CaptionHeight - WorkControl.Height) \ 2
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CenterNonAmsFormBaseForms.", ex)
        End Try
    End Sub
    Public Sub HideModalForms(ByVal FormToHide As draderexFormBase)
        Dim ChildForm As draderexFormBase ' Embedded form found in the controls.
        Dim ctlNbr As Integer
        Dim WorkForm As draderexFormBase ' Used to iterate through the MDI children.
        Try
            WorkForm = FormToHide
            ' Hide the form.
            If WorkForm.draderexFormMode = FormMode.Modal Then
                WorkForm.Hide()
                If WorkForm.Parent IsNot Nothing AndAlso WorkForm.Parent.Controls.Contains(WorkForm) Then
                    WorkForm.Parent.Controls.Remove(WorkForm)
                End If
            End If
            ' Look for embeded forms.
            ctlNbr = 0
            ' Count is read again on every pass because the recursive call removes a Modal child
            ' from this same collection; the index then stays put, as the next control has moved
            ' into that place.
            While ctlNbr <= WorkForm.Controls.Count - 1
                If TypeOf WorkForm.Controls(ctlNbr) Is draderexFormBase Then
                    ChildForm = DirectCast(WorkForm.Controls(ctlNbr), draderexFormBase)
                    ' have we found a sub-form.
                    If ChildForm.draderexFormMode = FormMode.Modal Then
                        ChildForm.Hide()
                        HideModalForms(ChildForm)
                        If Not WorkForm.Controls.Contains(ChildForm) Then ctlNbr -= 1
                    End If
                    ' The flag is cleared as soon as any amsFormBase child is found, whatever its
                    ' mode.
                    FormToHide.draderexHostingModalControls = False
                End If
                ctlNbr += 1
            End While
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in HideModalForm.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Clearing the shared last-wizard reference at the end makes the next AddModalWizardForm size
    ''' itself through SetPercentOfPredecessor instead of copying a previous wizard.
    ''' </summary>
    Public Sub HideModalWizardForms(ByVal FormToHide As draderexFormBase)
        ' This routine will find any ModalWizardForm[s] in the FormToHide and will hide them.
        Dim ctlNbr As Integer
        Dim WorkForm As draderexFormBase ' Used to iterate through the MDI children.
        Try
            WorkForm = FormToHide
            ' Hide the form.
            If WorkForm.draderexFormMode = FormMode.ModalWizard Then
                WorkForm.Hide()
            End If
            ' Look for embeded forms.
            For ctlNbr = 0 To WorkForm.Controls.Count - 1
                If TypeOf WorkForm.Controls(ctlNbr) Is draderexFormBase Then
                    If DirectCast(WorkForm.Controls(ctlNbr), draderexFormBase).draderexFormMode = FormMode.ModalWizard Then
                        WorkForm.Controls(ctlNbr).Hide()
                        ' This call hides and removes only the Modal forms below the wizard;
                        ' wizard forms nested deeper are not searched.
                        HideModalForms(DirectCast(WorkForm.Controls(ctlNbr), draderexFormBase))
                    End If
                End If
            Next
            ' Last ModalWizardform was just hidden, reset the variable.
            mLastModalWizardForm = Nothing
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in HideModalWizardForms.", ex)
        End Try
    End Sub
    Private Sub ActivateDeactivateModalForms(ByVal form As draderexFormBase, ByVal Active As Boolean)
        ' Activates or deactives the modal forms of a screen.
        Try
            ' Iterate through the control of a form looking for amsFormBase forms.
            For Each workControl As Control In form.Controls
                ' CInt(True) is -1 in VB, and any nonzero wParam means active, so the same call
                ' draws captions active or inactive. The recursion reaches forms hosted inside
                ' hosted forms.
                If TypeOf workControl Is draderexFormBase Then
                    ' Compress the controls to a local amsFormbase variable.
                    Dim WorkModalForm As draderexFormBase = DirectCast(workControl, draderexFormBase)
                    ' Trigger an NCActivate event for the form which will update the color of the form's toolbar.
                    SendMessage(WorkModalForm.Handle, WM_NCACTIVATE, CInt(Active), 0)
                    ' recursevily call the subroutine to reset the color of the column header and enable the controls.
                    ActivateDeactivateModalForms(WorkModalForm, Active)
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ActivateDeactivateModalForms.", ex)
        End Try
    End Sub
    <Browsable(False)> _
    Public ReadOnly Property FormClosing() As Boolean
        Get
            Return mFormClosing
        End Get
    End Property
    <Browsable(False)> _
    Public Property ArrLabels() As System.Collections.ArrayList
        Get
            Return mArrLabels
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            mArrLabels = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Lines() As System.Collections.ArrayList
        Get
            Return mLines
        End Get
        Set(ByVal value As System.Collections.ArrayList)
            mLines = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property LockingFormControls() As Boolean
        Get
            Return mLockingFormControls
        End Get
        Set(ByVal value As Boolean)
            mLockingFormControls = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property ClassModBase() As clsModBase
        Get
            Return mClassModBase
        End Get
        Set(ByVal value As clsModBase)
            mClassModBase = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property mdiParentForm() As Form
        Get
            Return mMdiParentForm
        End Get
        Set(ByVal Value As Form)
            mMdiParentForm = Value
        End Set
    End Property
    ' This property is being replaced with a Property that 
    ' allows the forms to be hosted modally inside of other forms.
    <Browsable(False), Description("This property is being replaced by amsFormMode in the base class.")> _
    Public Property AmsModal() As Boolean
        Get
            Return mAmsModal
        End Get
        Set(ByVal value As Boolean)
            mAmsModal = value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
    System.ComponentModel.Browsable(False)> _
    Public Property draderexHostingModalControls() As Boolean
        Get
            Return mHostingModalControls
        End Get
        Set(ByVal value As Boolean)
            mHostingModalControls = value
        End Set
    End Property
    Public Shared ReadOnly Property TypeOfModalControlsHosted() As FormMode
        Get
            Return mTypeOfModalControlsHosted
        End Get
    End Property
    <Description("This property is used internally."), Browsable(False)> _
     Public Property FormToolTip() As ToolTip
        Get
            Return mFormToolTip
        End Get
        Set(ByVal Value As ToolTip)
            mFormToolTip = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property shutDownOnError() As Boolean
        Get
            Return (mshutDownOnError)
        End Get
        Set(ByVal value As Boolean)
            mshutDownOnError = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property ShutDownFromServer() As Boolean
        Get
            Return mShutDownFromServer
        End Get
        Set(ByVal value As Boolean)
            mShutDownFromServer = value
            ' A server shutdown lets OnClosing close the form without the F8 redirect. Marking
            ' FormClosing also stops UpdateControls. Setting the property back to False leaves
            ' FormClosing True.
            If value = True Then
                mFormClosing = True
            End If
        End Set
    End Property
    Public Property Initialized() As Boolean
        Get
            Return mInitialized
        End Get
        Set(ByVal value As Boolean)
            mInitialized = value
        End Set
    End Property
    <Browsable(False)> _
     Public Property AmsColsWide() As Integer
        Get
            Return (mAmsColsWide)
        End Get
        Set(ByVal value As Integer)
            mAmsColsWide = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property AmsRowsTall() As Integer
        Get
            Return (mAmsRowsTall)
        End Get
        Set(ByVal value As Integer)
            mAmsRowsTall = value
        End Set
    End Property
    Protected Property ProcessedFunctionKey() As Boolean
        Get
            Return (mProcessedFunctionKey)
        End Get
        Set(ByVal value As Boolean)
            mProcessedFunctionKey = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property MenuOption() As String
        Get
            Return mMenuOption
        End Get
        Set(ByVal value As String)
            mMenuOption = value
        End Set
    End Property
    ' Used to change the color of a line based on a variable in the AMS properties editor,
    ' As opposed to the Visual Studio default color properties editor.
    Public Property LineColor() As System.Drawing.Color
        Get
            Return mLineColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            ' Lines already in Lines are recoloured at once. A line added later keeps its own
            ' colour until this setter or UpdateLinesColor runs again.
            mLineColor = value
            UpdateLinesColor()
        End Set
    End Property
    Public Property ButtonBackColor() As Color
        Get
            Return mButtonBackColor
        End Get
        Set(ByVal value As Color)
            mButtonBackColor = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property CrntActiveControl() As iDraderexBufferControl
        Get
            Return mCrntActiveControl
        End Get
        Set(ByVal value As iDraderexBufferControl)
            ' Only three kinds of control are accepted: one directly on the form, one directly on
            ' PanelCtl, or a grid cell editor whose grid lies anywhere inside PanelCtl. Any other
            ' value is silently ignored, and the previous control stays current.
            If value Is Nothing Then
                mCrntActiveControl = Nothing
            ElseIf Me.Controls.Contains(value) Then
                mCrntActiveControl = value
            Else
                Dim workPanel As draderexPanel = Me.PanelCtl
                If Not workPanel Is Nothing Then
                    If TypeOf value Is iGridCellEditor Then
                        Dim workCellEditor As iGridCellEditor = CType(value, iGridCellEditor)
                        If workPanel.Contains(workCellEditor.Grid) Then
                            mCrntActiveControl = value
                        End If
                    ElseIf workPanel.Controls.Contains(value) Then
                        mCrntActiveControl = value
                    End If
                End If
            End If
        End Set
    End Property
    <Browsable(False)> _
    Public WriteOnly Property DisabledGrid() As Boolean
        Set(ByVal value As Boolean)
        End Set
    End Property
    <Browsable(False)> _
    Public Property draderexOriginalDimensions() As Rectangle
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal value As Rectangle)
            mOriginalDimensions = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property CurrentFontIdx() As Integer
        Get
            Return mCurrentFontIdx
        End Get
        Set(ByVal value As Integer)
            mCurrentFontIdx = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Current3dFontIdx() As Integer
        Get
            Return mCurrent3dFontIdx
        End Get
        Set(ByVal value As Integer)
            mCurrent3dFontIdx = value
        End Set
    End Property
    Public Property ChildFormSize() As ChildFormSizeDelegate
        Get
            Return mChildFormSize
        End Get
        Set(ByVal value As ChildFormSizeDelegate)
            mChildFormSize = value
        End Set
    End Property
    <Browsable(False)> _
    Public Property FieldEnhancementTable() As String
        Get
            Return (mFieldEnhancementTable)
        End Get
        Set(ByVal value As String)
            mFieldEnhancementTable = value
        End Set
    End Property
    <Browsable(False)> _
     Public Property FieldTypeTable() As String
        Get
            Return (mFieldTypeTable)
        End Get
        Set(ByVal value As String)
            mFieldTypeTable = value
        End Set
    End Property
    Private Sub UpdateLabelControls()
        Dim ctlNbr As Integer
        Dim WorkLabel As draderexLabel
        Try
            ' Do NOT execute code if this is the designer.
            If Me.DesignMode Then
                Exit Sub
            End If
            For ctlNbr = 0 To mArrLabels.Count - 1
                WorkLabel = CType(mArrLabels(ctlNbr), draderexLabel)
                ' Each call flips visibility, so a full on/off blink takes two calls. Every
                ' ArrLabels item must be an amsLabel; any other type throws, and the labels after
                ' it are skipped for that call.
                If WorkLabel.draderexBlink Then
                    ' Toggle the Visibility of the label.
                    WorkLabel.Visible = Not WorkLabel.Visible
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred setting blinking labels.", ex)
        End Try
    End Sub
    Private Sub UpdateControls()
        Try
            ' Bail if this is the designer.
            If Me.DesignMode OrElse mFormClosing OrElse mDisposed Then
                Exit Sub
            End If
            ' Update the state of any dropdown controls.
            If PanelCtl IsNot Nothing Then
                For Each WorkControl As Control In PanelCtl.Controls
                    ' Update the dropdown control.
                    If TypeOf WorkControl Is draderexDropDown Then
                        With DirectCast(WorkControl, draderexDropDown)
                            If Not .draderexTextBuffer Is Nothing Then
                                .SelectItemInList()
                            End If
                        End With
                    Else
                        If TypeOf WorkControl Is draderexTextBox Then
                            With DirectCast(WorkControl, draderexTextBox)
                                If Not CType(WorkControl, TextBox).Multiline Then
                                    ' Add a tooltip if the length of the text is greater than its visible lenght.
                                    If .draderexMaxLength > .draderexLength Then
                                        If CType(WorkControl, TextBox).Text.TrimEnd.Length > .draderexLength Then
                                            mFormToolTip.SetToolTip(WorkControl, CType(WorkControl, TextBox).Text)
                                        End If
                                    End If
                                End If
                            End With
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsFormBase:UpdateDropDownControls.", ex)
        End Try
    End Sub
    Public Sub UnSelectDropDownText()
        Try
            ' Do not select the text in the combobox and force the caret to the begining (left side) of the text.
            ' This overcomes a bleed over bug into other controls on the screen.
            ' Update the state of any dropdown controls.
            For Each WorkControl As Control In PanelCtl.Controls
                If TypeOf WorkControl Is draderexDropDown Then
                    With DirectCast(WorkControl, draderexDropDown)
                        .SelectionStart = 0
                        .SelectionLength = 0
                    End With
                End If
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UnSelectDropDownText.", ex)
        End Try
    End Sub
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Try
            ' Position the screen manually.
            Me.StartPosition = FormStartPosition.Manual
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsFormBase:OnLoad", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only visible, enabled buttons directly on PanelCtl are considered. With several matches
    ''' every name is reported and the last one in control order is returned. With no match, no
    ''' PanelCtl or an error, the result is Nothing.
    ''' </summary>
    Public Function GetFKeyButton(ByVal Fkey As SoltaVel.draderexButton.FKey) As SoltaVel.draderexButton
        ' If more than one button is mapped to an fkey, display a message and return the last one found.
        Dim fKeyNameCnt As Integer
        Dim WorkButton As SoltaVel.draderexButton = Nothing
        Dim FoundButton As SoltaVel.draderexButton = Nothing
        Try
            Dim fKeyNames() As String = Nothing
            Dim tmpFkeyNames As String = ""
            If Not Me.PanelCtl Is Nothing Then
                ' Look at all the controls on the screen for button controls.
                For Each WorkControl As Control In Me.PanelCtl.Controls
                    If TypeOf WorkControl Is draderexButton Then
                        If WorkControl.Visible And WorkControl.Enabled Then
                            WorkButton = CType(WorkControl, draderexButton)
                            If WorkButton.draderexFkeyMap = Fkey Then
                                ReDim Preserve fKeyNames(0 To fKeyNameCnt)
                                fKeyNames(fKeyNameCnt) = WorkButton.draderexName
                                fKeyNameCnt += 1
                                FoundButton = WorkButton
                            End If
                        End If
                    End If
                Next
            End If
            ' Bug fix for "An error occurred accessing...".
            If Not fKeyNames Is Nothing Then
                For i As Integer = 0 To fKeyNames.Length - 1
                    ' Add text to a var so that we can display a mesg to the user if more than one FKey maps to a function key.
                    If i = 0 Then
                        tmpFkeyNames &= fKeyNames(i)
                    Else
                        tmpFkeyNames &= ", " & fKeyNames(i)
                    End If
                Next
                ' Display a msg as more than one button is mapped to an fkey.
                If fKeyNames.Length > 1 Then
                    GarreFenDlg.ShowError("The following buttons " _
                                          & "'" & tmpFkeyNames & "'" & ", are buttons mapped to " _
                                          & "'" & "F" & Fkey & "'" & ". Check button mapping via " _
                                          & "the amsFKeyMap property!", Nothing, cUtils.CrntFormFileName, cUtils.CrntScreenName)
                End If
            End If
            Return (FoundButton)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred acquiring an FKey", ex)
        End Try
        Return Nothing
    End Function
    Public Sub UpdateLinesColor()
        ' Adjust the lines color if it has been changed in the property editor.
        Dim ctlNbr As Integer
        Dim workLine As draderexLine
        Try
            ' Every mLines item must be an amsLine; a different type throws and stops the loop.
            ' BringToFront keeps each line in front of its sibling controls.
            For ctlNbr = 0 To mLines.Count - 1
                workLine = CType(mLines(ctlNbr), draderexLine)
                workLine.LineColor = mLineColor
                workLine.BringToFront()
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred updating line colors for the screen.", ex)
        End Try
    End Sub
    Public Event ProcessAmsBufferControl(ByVal buffCtl As iDraderexBufferControl, ByVal ua As iDraderexBufferControl.UserAction)
    Private Sub ProcessBufferControl(ByVal buffCtl As iDraderexBufferControl, ByVal ua As iDraderexBufferControl.UserAction)
        Try
            Dim WorkButton As draderexButton
            If TypeOf buffCtl Is draderexButton Then
                WorkButton = CType(buffCtl, draderexButton)
                ' Only F1 and F8 function buttons set the flag; ProcessAmsBufferControl is raised
                ' for every control either way.
                If WorkButton.draderexButtonType = draderexButton.draderexButtonTypeEnum.FunctionKey Then
                    If WorkButton.draderexFKeyIndex = draderexButton.FKey.F1 Or WorkButton.draderexFKeyIndex = draderexButton.FKey.F8 Then
                        ' Note: Flag will be reset in ProcessKeyDown event and SetFormFields method.
                        mProcessedFunctionKey = True
                    End If
                End If
            End If
            RaiseEvent ProcessAmsBufferControl(buffCtl, ua)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred processing the control buffer", ex)
        End Try
    End Sub
    ''' <summary>
    ''' MyBase.OnClosing runs first, so Closing handlers see the request before it is cancelled. An
    ''' enabled form that was not shut down on error or by the server is never closed here. Its
    ''' close is cancelled and turned into an F8 click, and the screen's F8 handling decides what
    ''' happens. Only a disabled form or a set shutdown flag lets the close go on and sets
    ''' FormClosing.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)
            If Not mshutDownOnError And Not mShutDownFromServer Then
                If Me.Enabled Then
                    ' Programatically trigger Function key 8 that will the 'self closing' of the screen.
                    e.Cancel = True
                    RaiseEvent cmdFKeyClick(Nothing, draderexButton.FKey.F8)
                    mProcessedFunctionKey = True
                    Exit Sub
                End If
            End If
            mFormClosing = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred when closing a screen.", ex)
        End Try
    End Sub
    ' Occurs whenever the form is activated.
    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        MyBase.OnActivated(e)
        Active = True
        ' Set this flag to false as we want the cursor to be placed by ProcessKeyDown event.
        mProcessedFunctionKey = False
        ' Hosted forms are drawn active together with this form; OnDeactivate draws them inactive.
        ActivateDeactivateModalForms(Me, True)
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Me.Cursor = Cursors.WaitCursor Then
            Beep()
        End If
    End Sub
    Private Sub PanelCtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mPanelCtl.Click
        If Me.Cursor = Cursors.WaitCursor Then
            Beep()
        End If
    End Sub
    'Occurs whenever the form is deactivated.
    Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)
        MyBase.OnDeactivate(e)
        Active = False
        ActivateDeactivateModalForms(Me, False)
    End Sub
    Private Sub TimerTick(ByVal sender As Object, ByVal e As EventArgs)
        UpdateLabelControls()
    End Sub
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        Try
            Dim FormUtils As New cUtils
            ' Owned forms are recentred on this form every time it receives focus.
            For frmNbr As Integer = 0 To Me.OwnedForms.Length - 1
                FormUtils.CenterFormOnControl(Me.OwnedForms(frmNbr), Me)
            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsFormBase:OnEnter", ex)
        End Try
    End Sub
    ' Occurs after the height or width changes.
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        Try
            ' The bounds are recorded only in the designer, so resizing at run time never changes
            ' the reference size SetPercentOfPredecessor compares with 696 x 523.
            If Me.DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in amsFormBase:OnSizeChanged", ex)
        End Try
    End Sub
    'Occurs after the visible property is changed.
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        ' This runs every time the form becomes visible, including the Hide/Show cycle in
        ' AddModalForm.
        If Me.Visible AndAlso Not mFormClosing AndAlso Not ShutDownFromServer Then
            UpdateControls()
        End If
    End Sub
    Public Function AddModalForm(ByVal LastVisibleForm As draderexFormBase) As Form
        ' Add a form as a modal form. The calling form's MdiParent is passed in as an argument..
        ' Place the child form in the lowest level child form of LastVisibleForm.
        Try
            If LastVisibleForm Is Nothing Then
                Throw (New Exception("Missing a Form to show the Modal Form on."))
            End If
            ' mTypeOfModalControlsHosted is Shared. Once any form has hosted a ModalWizard form,
            ' this method throws for every form in the process, and AddModalWizardForm does the
            ' same after a Modal form. The throw is caught below, so callers only get Nothing and
            ' the error dialog.
            If mTypeOfModalControlsHosted = FormMode.ModalWizard Then
                Throw (New Exception("A Form has previously been loaded that has it's AmsFormMode " _
                                     & "property set to 'ModalWizard' mode. Modal and ModalWizard modes " _
                                     & "cannot be used together."))
            End If
            ' Next check to see if the LastVisibleForm has been snapped out without a modal child since.
            If LastVisibleForm.MdiParent Is Nothing Then
                ' This runs at most once per snap-out because the flag is cleared first. It
                ' applies only when LastVisibleForm is not an MDI child.
                If LastVisibleForm.mNoModalChildSinceSnapOut Then
                    LastVisibleForm.mNoModalChildSinceSnapOut = False
                    LastVisibleForm.Hide() 'Remove caption and border.
                    LastVisibleForm.Show() 'And add them back.
                End If
            End If
            ' Do not associate this form to an MainForm.
            Me.MdiParent = Nothing
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            ' Make the new form a ToolWindow.
            Me.TopLevel = False
            ' NOTE: By default, when the TopLevel property is set to true, a form can be displayed 
            '       outside its parent window. When you set the property to false, its parent becomes
            '       the first parent window that is a progier that accepts the form.
            'Find the top most child form to add the Form to.
            Dim targetForm As draderexFormBase = Nothing
            ' targetForm is never left Nothing while LastVisibleForm is set. If no visible,
            ' enabled amsFormBase child exists, LastVisibleForm itself becomes the target.
            FindFormAtTopOfFormStack(LastVisibleForm, targetForm)
            ' TopLevel must already be False; Windows Forms refuses to add a top-level form to
            ' another control's Controls.
            targetForm.Controls.Add(Me)
            ' Flag the form that should host modal forms.
            targetForm.draderexHostingModalControls = True
            ' Set the forms width and height.
            If draderexFormMode = FormMode.ModalWizard Then
                ' A wizard hosted inside a wizard takes its host's full size.
                If DirectCast(Me.Parent, draderexFormBase).draderexFormMode = FormMode.ModalWizard Then
                    Me.Width = Me.Parent.Width
                    Me.Height = Me.Parent.Height
                Else
                    SetPercentOfPredecessor()
                    ' Set the modal form's width and height to be some percentage of the top level form's width and height.
                    Me.Width = CInt(LastVisibleForm.Width * mPercentOfPredecessorWidth)
                    Me.Height = CInt(LastVisibleForm.Height * mPercentOfPredecessorHeight)
                End If
            Else
                SetPercentOfPredecessor()
                ' Set the modal form's width and height to be some percentage of the top level form's width and height.
                Dim workWidth As Integer = CInt(targetForm.Width * mPercentOfPredecessorWidth)
                Dim workHeight As Integer = CInt(targetForm.Height * mPercentOfPredecessorHeight)
                ' The minimum height is twice the host's non-client height (outer height less
                ' client height). A shorter form is stretched to it, and its width grows by the
                ' same ratio to keep its shape: a host 500 tall with a 470 client gives 60, so a
                ' 200 x 40 form becomes 300 x 60.
                Dim workMinHeight As Integer = (targetForm.Height - targetForm.ClientRectangle.Height) * 2
                If workHeight < workMinHeight Then
                    workWidth = CInt(workWidth * (workMinHeight / workHeight))
                    workHeight = workMinHeight
                End If
                Me.Size = New Drawing.Size(workWidth, workHeight)
            End If
            ' Center the new form in the bottom most form.
            CenterFormInForm(targetForm)
            ' Bug Fix for the "An error occurred in RestoreScreen" error on worksheets.
            Me.BringToFront()
            Me.Show()
            ' Flag the 'LastVisibleForm' that it is hosting a ModalControl.
            LastVisibleForm.draderexHostingModalControls = True
            ' Flag the type of modal form that has been loaded.
            mTypeOfModalControlsHosted = FormMode.Modal
            ' WM_NCACTIVATE with wParam 1 draws the caption as active. A form added as a child
            ' control never becomes the active window, so its title bar would otherwise stay drawn
            ' as inactive.
            SendMessage(Me.Handle, WM_NCACTIVATE, 1, 0)
            Return (Me)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AddModalForm.", ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only the first visible and enabled amsFormBase child is followed at each level. A second
    ''' such child and everything inside it are never searched.
    ''' </summary>
    Public Sub FindFormAtTopOfFormStack(ByVal SearchFrm As draderexFormBase, ByRef FoundFrm As draderexFormBase)
        Dim x As Control
        For Each x In SearchFrm.Controls
            If TypeOf (x) Is draderexFormBase AndAlso x.Visible AndAlso x.Enabled Then
                FindFormAtTopOfFormStack(CType(x, draderexFormBase), FoundFrm)
                Return
            End If
        Next x
        FoundFrm = SearchFrm
    End Sub
    Public Function AddModalWizardForm(ByVal LastVisibleForm As draderexFormBase) As Form
        Try
            If LastVisibleForm Is Nothing Then
                Throw (New Exception("Missing a Form to show the Modal Form on."))
            End If
            If mTypeOfModalControlsHosted = FormMode.Modal Then
                Throw (New Exception("A Form has previously been loaded that has it's AmsFormMode " _
                                     & "property set to 'Modal' mode. Modal and ModalWizard modes " _
                                     & "cannot be used together."))
            End If
            ' Fix for the form tabs not being highlighted.
            Me.MdiParent = Nothing
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            Me.TopLevel = False
            ' TopLevel was set to False just above; a top-level form cannot be added as a child
            ' control.
            LastVisibleForm.Controls.Add(Me)
            ' Flag the 'LastVisibleForm' that it is hosting a ModalControlForm.
            LastVisibleForm.draderexHostingModalControls = True
            ' Flag the type of modal form that has been loaded (NOTE: Needed to disable other MDI child forms).
            mTypeOfModalControlsHosted = FormMode.ModalWizard
            ' The first wizard is sized through SetPercentOfPredecessor. Every later one copies
            ' the previous wizard's size, so all wizard steps keep one size until
            ' HideModalWizardForms clears the reference.
            If mLastModalWizardForm Is Nothing Then
                ' Set the modal form's width and height to be some percentage of the top level form's width and height.
                SetPercentOfPredecessor()
                Me.Width = CInt(LastVisibleForm.Width * mPercentOfPredecessorWidth)
                Me.Height = CInt(LastVisibleForm.Height * mPercentOfPredecessorHeight)
            Else
                ' Set the modal wizard form's width and height equal to the last open modal wizard form.
                Me.Width = mLastModalWizardForm.Width
                Me.Height = mLastModalWizardForm.Height
            End If
            ' Center the new form in the bottom most form.
            CenterFormInForm(LastVisibleForm)
            ' Set the newly created form as the 'New Modal Form'.
            mLastModalWizardForm = Me
            ' Bug fix for the "An error occurred in RestoreScreen" error on worksheets.
            Me.BringToFront()
            Me.Show()
            SendMessage(Me.Handle, WM_NCACTIVATE, 1, 0)
            Return (Me)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AddModalWizardForm.", ex)
            Return Nothing
        End Try
    End Function
    Public Sub RemoveModalForms(Optional ByVal ClientForServerIsdisposing As Boolean = False)
        ' Remove all the modal children of this form and all the children of the modal children.
        Try
            For Each workControl As Control In New ArrayList(Me.Controls)
                If TypeOf workControl Is draderexFormBase Then
                    Dim WorkModalForm As draderexFormBase = DirectCast(workControl, draderexFormBase)
                    ' When a ClientForm is triggered by a Server, mark this flag so this routine can Show() the MsgBox() 
                    ' and then the Form.Dispose() routine.
                    If ClientForServerIsdisposing Then
                        WorkModalForm.ShutDownFromServer = True
                        WorkModalForm.mFormClosing = True
                    End If
                    Me.Controls.Remove(WorkModalForm)
                    ' Hide child form so that the next record can be shown.
                    WorkModalForm.Hide()
                    ' Set the parent of the modal form back to the MDIParent whe looping out of the control is not a modal control.
                    If WorkModalForm.draderexFormMode = FormMode.NonModal Then
                        WorkModalForm.MdiParent = Me.MdiParent
                    End If
                    'Need to find any child forms of the form we just closed.
                    WorkModalForm.RemoveModalForms(ClientForServerIsdisposing)
                End If
            Next
            ' No modal children are being hosted.
            draderexHostingModalControls = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RemoveModalForms.", ex)
        End Try
    End Sub
    Public Sub RemoveAndCloseModalForms()
        Dim workChildForm As draderexFormBase
        Try
            For Each workControl As Control In New ArrayList(Me.Controls)
                If TypeOf workControl Is draderexFormBase Then
                    workChildForm = CType(workControl, draderexFormBase)
                    Me.Controls.Remove(workChildForm)
                    workChildForm.RemoveModalForms(False)
                    ' Close goes through OnClosing. A child that is enabled and has neither
                    ' shutdown flag set is therefore not closed but receives an F8 click. By then
                    ' it has already been removed from this form and has had its own modal
                    ' children removed.
                    workChildForm.Close()
                End If
            Next
            ' No modal children are being hosted.
            draderexHostingModalControls = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RemoveAndCloseModalForms.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Full-size screens and smaller screens are scaled differently, and the result is a share of
    ''' the host's size, not a pixel size.
    ''' </summary>
    Private Sub SetPercentOfPredecessor()
        ' Purpose is to calculate what percentage of screen width the modal form should occupy based on the size of the top level form.
        ' Called from AddModalForm() and AddModalWizardForm().
        Dim BaseFormSize As New Size(696, 523)
        Dim FormWidth As Integer ' Holds the width of the screen given it's and it's prarent's screen ratios.
        Dim FormHeight As Integer ' Holds the height of the screen given it's and it's prarent's screen ratios.
        Dim TopLevelForm As draderexFormBase ' Used to iterate through the MDI parents.
        Try
            ' Determine whether the top level screen is 696 and 523.
            If Me.mOriginalDimensions.Width >= BaseFormSize.Width - 10 AndAlso _
                Me.mOriginalDimensions.Height >= BaseFormSize.Height - 10 Then
                ' First assume that the screen, 80 columns by 31 rows, is being used.
                mPercentOfPredecessorWidth = CSng(mOriginalDimensions.Width / BaseFormSize.Width * 0.9!)
                mPercentOfPredecessorHeight = CSng(mOriginalDimensions.Height / BaseFormSize.Height * 0.9!)
            Else
                ' Smaller screens walk up to the outermost amsFormBase parent, scale their
                ' original size by that form's size over the base, and take the result as a share
                ' of the direct parent, capped at 0.9. Example: original width 400, outermost form
                ' 1044 wide, parent 1000 wide: 400 * 1044 / 696 = 600, share 0.6.
                TopLevelForm = Me
                While Not TopLevelForm.Parent Is Nothing AndAlso TypeOf TopLevelForm.Parent Is draderexFormBase
                    TopLevelForm = DirectCast(TopLevelForm.Parent, draderexFormBase)
                End While
                ' Find the percdentage of the real width before reductions to parent screens are made.
                FormWidth = CInt(mOriginalDimensions.Width * (GetFormsNonMinimizedBounds(TopLevelForm).Width / BaseFormSize.Width))
                ' Me.Parent must already be set here; both Add methods add the form to its host
                ' before calling this routine.
                mPercentOfPredecessorWidth = FormWidth / GetFormsNonMinimizedBounds(Me.Parent).Width
                If mPercentOfPredecessorWidth > 0.9 Then
                    mPercentOfPredecessorWidth = 0.9
                End If
                ' Find the percdentage of the real height before reductions to parent screens are made.
                FormHeight = CInt(mOriginalDimensions.Height * (GetFormsNonMinimizedBounds(TopLevelForm).Height / BaseFormSize.Height))
                mPercentOfPredecessorHeight = FormHeight / GetFormsNonMinimizedBounds(Me.Parent).Height
                If mPercentOfPredecessorHeight > 0.9 Then
                    mPercentOfPredecessorHeight = 0.9
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SetPercentOfPredecessor.", ex)
        End Try
    End Sub
    Private Function GetFormsNonMinimizedBounds(ByVal Frm As TelvaRenMDIChildForm) As Rectangle
        ' Purpose if to return a Rectangle class representing the size and position of a single form. Forms size and placement
        ' is needed to determine what sice window modal forms will be placed in.
        ' Called from SetPercentOfPredecessor().
        Try
            ' A minimized form reports the bounds it had before: the stored maximized bounds if it
            ' was maximized, else RestoreBounds.
            If Frm.WindowState = FormWindowState.Minimized Then
                ' Get the size and location of a minimized form.
                If Frm.PriorNonMinimizedWindowState = FormWindowState.Maximized Then
                    Return Frm.PriorMaximzedBounds
                Else
                    Return Frm.RestoreBounds
                End If
            Else
                ' A 0 x 0 form has not been sized yet. An MDI child then counts as 70% of its MDI
                ' parent (a 1000 x 800 parent gives 700 x 560); any other form uses RestoreBounds.
                If Frm.Width = 0 AndAlso Frm.Height = 0 Then
                    ' These branches assign to the function name instead of returning, so the
                    ' value is handed back at End Function. On an exception the result is an empty
                    ' Rectangle.
                    If Not Frm.MdiParent Is Nothing Then
                        If Frm.MdiParent.WindowState = FormWindowState.Minimized Then
                            GetFormsNonMinimizedBounds = Frm.MdiParent.RestoreBounds
                        Else
                            GetFormsNonMinimizedBounds = Frm.MdiParent.Bounds
                        End If
                        GetFormsNonMinimizedBounds.Width = CInt(GetFormsNonMinimizedBounds.Width * 0.7)
                        GetFormsNonMinimizedBounds.Height = CInt(GetFormsNonMinimizedBounds.Height * 0.7)
                    Else
                        GetFormsNonMinimizedBounds = Frm.RestoreBounds
                    End If
                Else
                    ' Report the size and location of a normal screen.
                    Return Frm.Bounds
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetFormsNonMinimizedBounds.", ex)
        End Try
    End Function
    Public Sub CenterFormInForm(ByVal FormToCenterIn As draderexFormBase)
        Try
            ' / followed by CInt rounds halves to even: (700 - 301) / 2 = 199.5 becomes 200, but
            ' (700 - 303) / 2 = 198.5 becomes 198. The location is relative to the host's client
            ' area, because the form is one of its child controls.
            Me.Location = New Point(CInt((FormToCenterIn.ClientSize.Width - Me.Width) / 2), _
                                     CInt((FormToCenterIn.ClientSize.Height - Me.Height) / 2))
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in CenterFormInForm.", ex)
        End Try
    End Sub
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Try
            ' Nothing here runs in the designer. A form in Modal or ModalWizard mode is kept in
            ' Normal state and gets its caption drawn active again after every resize.
            If LicenseManager.UsageMode = LicenseUsageMode.Runtime Then
                ' Resize and position any modal forms that are hosted by this form.
                If draderexHostingModalControls Then
                    ResizeAndCenterModalForms()
                End If
                CenterNonAmsFormBaseForms()
                If Not draderexFormMode = FormMode.NonModal Then
                    If Not Me.WindowState = FormWindowState.Normal Then
                        Me.WindowState = FormWindowState.Normal ' Must be set to normal else an exception is thrown.
                    End If
                    SendMessage(Me.Handle, WM_NCACTIVATE, 1, 0)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in amsFormBase.Resize.", ex)
        End Try
    End Sub
End Class

Imports DevExpress.XtraEditors
Imports SoltaVel
Imports Draderex.Utils
Imports SoltaVel.DraderexUtils

Public Class TelvaRenMDIChildForm
    Inherits MdiChildModalForm

#Region "Toolbar Entries Used By All Children"
    ''' <summary>
    ''' These fields are shared, so one set of buttons serves every child form.
    ''' </summary>
    Public Shared mtbbMainSave As ToolStripButton
    Public Shared mtbbMainCopy As ToolStripButton
    Public Shared mtbbMainPrint As ToolStripButton
#End Region

#Region "Context Menu Variables"
    Private ctxFullScreen As ToolStripMenuItem
    Private ctxRestore As ToolStripMenuItem
    Private ctxMinimize As ToolStripMenuItem
    Private ctxMaximize As ToolStripMenuItem
    Private ctxSnapOut As ToolStripMenuItem
    Private ctxSnapIn As ToolStripMenuItem
#End Region

    ''' <summary>
    ''' Both controls are never Nothing; the form itself stands in when no control is active.
    ''' </summary>
    Public Event ActiveControlChanged(sender As TelvaRenMDIChildForm, PriorControl As Control, CurrentControl As Control)
    Dim mblnDisposing As Boolean = False

    Public Sub New()
        MyBase.New

        Try
            Me.Name = "TelvaRenMDIChildForm"
            Me.Text = "TelvaRenMDIChildForm"
            Me.AutoScaleBaseSize = New System.Drawing.Size(8, 16)
            Me.ClientSize = New System.Drawing.Size(688, 496)
            Me.Font = New Font("DRADEREX01", 9.75, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.KeyPreview = True
            mFormDecoration = New FormDecoration(Me)
            ' The base constructor runs before any derived designer code, so mFormMode still holds
            ' its initial value here. If this test fails, mTopLevelForm stays Nothing until
            ' TopLevelForm is set, and the context menu handlers, shortcut keys and
            ' ToggleFullScreenMode all dereference it.
            If Not Me.DesignMode AndAlso mFormMode = FormMode.Normal Then
                mTopLevelForm = Me
            End If
            If Not Me.DesignMode Then InitializeContextMenu()
            ' This handler is attached even in design mode; SetContextMenuFontAndButtonSize exits
            ' early there, so the menu items that were never created are not touched.
            AddHandler cUtils.OnMenuFontIndexChange, AddressOf ContextMenuFontChanged
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in TelvaRenMDIChildForm.New.", ex)
        End Try
    End Sub

#Region "Context Menu Handling"
    Private Sub InitializeContextMenu()
        Try
            Me.ContextMenuStrip = mContextMenu
            ctxFullScreen = New ToolStripMenuItem("Full Screen                   Ctrl+L", Nothing, New EventHandler(AddressOf FullScreenTheTopLevelForm))
            ctxRestore = New ToolStripMenuItem("Restore down", Nothing, New EventHandler(AddressOf RestoreDownTheTopLevelForm))
            ctxMinimize = New ToolStripMenuItem("Minimize", Nothing, New EventHandler(AddressOf MinimizeTheTopLevelForm))
            ctxMaximize = New ToolStripMenuItem("Maximize", Nothing, New EventHandler(AddressOf MaximizeTheTopLevelForm))
            ctxSnapOut = New ToolStripMenuItem("Snap Out                      Ctrl+Shift+L", Nothing, New EventHandler(AddressOf SnapOutTheTopLevelForm))
            ctxSnapIn = New ToolStripMenuItem("Snap In                       Ctrl+Shift+L", Nothing, New EventHandler(AddressOf SnapInTheTopLevelForm))

            ' The font and icons are applied before the items are added, and again whenever the
            ' menu font index changes.
            SetContextMenuFontAndButtonSize()

            mContextMenu.Items.Add(ctxFullScreen)
            mContextMenu.Items.Add(ctxRestore)
            mContextMenu.Items.Add(ctxMinimize)
            mContextMenu.Items.Add(ctxMaximize)
            mContextMenu.Items.Add(ctxSnapOut)
            mContextMenu.Items.Add(ctxSnapIn)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in TelvaRenMDIChildForm.InitializeContextMenu.", ex)
        End Try
    End Sub

    Private Sub ContextMenuFontChanged()
        SetContextMenuFontAndButtonSize()
    End Sub

    Private Sub SetContextMenuFontAndButtonSize()
        Try
            ' With no font list loaded, the menu keeps its default font and gets no icons.
            ' MenuFontIndex must be a valid index into FontInfoList.
            If DesignMode OrElse Common.FontInfoList.Count = 0 Then Exit Sub
            mContextMenu.Font = Common.FontInfoList(cUtils.MenuFontIndex).RegFontNL
            ' Icons are square and sized to the font's line height in pixels. For example, a
            ' height of 15.6 gives 16 by 16 images.
            Dim buttonSizeScaler As Integer = CInt(mContextMenu.Font.GetHeight())
            mContextMenu.ImageScalingSize = New Size(buttonSizeScaler, buttonSizeScaler)
            ctxFullScreen.Image = cUtils.GetIcon("form_context_right_click_fullscreen", buttonSizeScaler)
            ctxRestore.Image = cUtils.GetIcon("form_context_right_click_restore_down", buttonSizeScaler)
            ctxMinimize.Image = cUtils.GetIcon("form_context_right_click_snapped_out_minimize", buttonSizeScaler)
            ctxMaximize.Image = cUtils.GetIcon("form_context_right_click_snapped_out_maximize", buttonSizeScaler)
            ctxMaximize.Image = cUtils.GetIcon("form_context_right_click_snapped_out_maximize", buttonSizeScaler)
            ctxSnapOut.Image = cUtils.GetIcon("form_context_right_click_snapout", buttonSizeScaler)
            ctxSnapIn.Image = cUtils.GetIcon("form_context_right_click_snap_in", buttonSizeScaler)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in TelvaRenMDIChildForm:SetContextMenuFontAndButtonSize.", ex)
        End Try
    End Sub

#End Region

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not disposing Then Exit Sub
            If IsDisposed Then Exit Sub
            If mFormDecoration IsNot Nothing Then
                mFormDecoration.Dispose()
                mFormDecoration = Nothing
            End If

#Region "Release Context Menu Variables"
            ' Unhooking stops the font-change source from holding this form and calling into menu
            ' items released below.
            RemoveHandler cUtils.OnMenuFontIndexChange, AddressOf ContextMenuFontChanged
            ctxFullScreen = Nothing
            ctxRestore = Nothing
            ctxMinimize = Nothing
            ctxMaximize = Nothing
            ctxSnapOut = Nothing
            ctxSnapIn = Nothing
            ' Disposing a ToolStripItem removes it from its owner's Items collection, so Items(0)
            ' is a different item on each pass and the loop ends when the menu is empty.
            Do While mContextMenu.Items.Count > 0
                ' Taken out first: Mono leaves a merged item in the menu when it is disposed.
                Dim item As ToolStripItem = mContextMenu.Items(0)
                mContextMenu.Items.RemoveAt(0)
                item.Dispose()
            Loop
            mContextMenu = Nothing
#End Region

            ' Set only when the cleanup above finished without an exception.
            mblnDisposing = True

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TelvaRenMDIChildForm:Dispose", ex)
        Finally
            Try
                MyBase.Dispose(disposing)
            Catch ex1 As Exception
                GarreFenDlg.ShowError("An error occurred in Finally of TelvaRenMDIChildForm:Dispose", ex1)
            End Try
        End Try
    End Sub

    'END Disposing Logic

    Public Overridable Sub OpenFile(ByVal strFileName As String)
    End Sub

    ''' <summary>
    ''' Declares the UpdateUI method which is used to signal a form that it needs to update the user interface.
    ''' If the form has controls which need to update, this method must be overridden.
    ''' </summary>
    ''' <remarks>If the form is a composite of other forms, the method must handle the propagation to those forms.</remarks>
    Public Overridable Sub UpdateUI()
    End Sub

    'This needs to be overridden to handle when font changes are performed in the main SMP.exe within PractPref.vb because it has access to ALL forms throughout the system
    Public Overridable Sub HandleDisplayChange()
    End Sub

    ''' <summary>
    ''' This method is meant to be overridden.  It is used as a sort of Superclass inherited notification method that will be
    ''' used by all deriving classes.  In this case it is expected to Save the Active User Control.
    ''' </summary>
    Public Overridable Sub SaveFile()
    End Sub

    ''' <summary>
    ''' This method is meant to be overridden.  It is used as a sort of Superclass inherited notification method that will be
    ''' used by all deriving classes.  In this case it is expected to Copy the Active User Control.
    ''' </summary>
    Public Overridable Sub CopyFile()
    End Sub

    ''' <summary>
    ''' This method is meant to be overridden.  It is used as a sort of Superclass inherited notification method that will be
    ''' used by all deriving classes.  In this case it is expected to Print the Active User Control.
    ''' </summary>
    Public Overridable Sub PrintFile()
    End Sub

    Public Sub Initialize()
    End Sub

    ''' <summary>
    ''' Used to set into a Rebar control when necessary.  For example used extensively in SMP.exe when Common Toolbars need to be added
    ''' to the top of a Child Form.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overridable ReadOnly Property RebarBandChild() As Control
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starting with the form itself means the first ActiveControlChanged event never passes
    ''' Nothing as PriorControl.
    ''' </summary>
    Private mPriorActiveControl As Control = Me

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedFormHeight() As Integer

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedFormLeft() As Integer

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedFormTop() As Integer

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property SavedFormWidth() As Integer

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Active() As Boolean

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        Try
            MyBase.OnActivated(e)
            mCurrentActiveForm = Me
            cUtils.CrntDraderexForm = CType(mTopLevelForm, Form)
            Active = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TelvaRenMDIChildForm:OnActivated", ex)
        End Try
    End Sub

    Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)
        Try
            MyBase.OnDeactivate(e)
            Active = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TelvaRenMDIChildForm:OnDeactivate", ex)
        End Try
    End Sub

    Public ReadOnly Property PriorActiveControl() As Control
        Get
            Return mPriorActiveControl
        End Get
    End Property

    ''' <summary>
    ''' WinForms calls UpdateDefaultButton when the active control changes, so the event is raised
    ''' from here. A Nothing ActiveControl is reported as the form itself, so handlers never receive
    ''' Nothing.
    ''' </summary>
    Protected Overrides Sub UpdateDefaultButton()
        Dim newActiveControl As Control
        MyBase.UpdateDefaultButton()
        Try
            If ActiveControl Is Nothing Then
                newActiveControl = Me
            Else
                newActiveControl = ActiveControl
            End If
            RaiseEvent ActiveControlChanged(Me, mPriorActiveControl, newActiveControl)
            mPriorActiveControl = newActiveControl
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TelvaRenMDIChildForm:UpdateDefaultButton", ex)
        End Try
    End Sub

    Private mPriorNonMinimizedWindowState As FormWindowState

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PriorNonMinimizedWindowState() As FormWindowState
        Get
            Return mPriorNonMinimizedWindowState
        End Get
    End Property

    Private mPriorMaximzedBounds As Rectangle

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PriorMaximzedBounds() As Rectangle
        Get
            Return mPriorMaximzedBounds
        End Get
    End Property

    ''' <summary>
    ''' Only WM_APPCOMMAND on a floating (top-level) form is acted on, and only for the two LParam
    ''' values tested. The message is always passed on to the base WndProc.
    ''' </summary>
    <DebuggerStepThrough()> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case &H319 'WM_APPCOMMAND
                If Me.TopLevel Then
                    If m.LParam = New IntPtr(-2147418112) Then
                        SendKeys.Send("{ESCAPE}") 'Looks like Escape key isn't handled when the close button is hit
                    ElseIf m.LParam = New IntPtr(-2147352576) Then
                        SendKeys.Send("{ENTER}")
                    End If
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Minimizing leaves both saved values untouched, so PriorNonMinimizedWindowState always holds
    ''' the last Normal or Maximized state to restore to. PriorMaximzedBounds changes only on
    ''' maximize.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Select Case Me.WindowState
            Case FormWindowState.Normal
                GarreFenDlg.LogMessage(Me.Text & " resized to bounds=" & Me.Bounds.ToString())
                mPriorNonMinimizedWindowState = Me.WindowState
            Case FormWindowState.Minimized
                GarreFenDlg.LogMessage(Me.Text & " minimized")
            Case FormWindowState.Maximized
                GarreFenDlg.LogMessage(Me.Text & " maximized to bounds=" & Me.Bounds.ToString())
                mPriorNonMinimizedWindowState = Me.WindowState
                mPriorMaximzedBounds = Me.Bounds
        End Select
    End Sub

    Private mLegacy As Boolean = True
    Private mSettingLegacyFont As Boolean
    ''' <summary>
    ''' Tells Whether it is a Legacy Controls form, default to true value.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <System.ComponentModel.DefaultValue(True), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Whether or not this form supports Legacy or Non-Legacy controls. Non-Legacy controls can be 3-D and support proportional fonts like Arial.")> _
    Public Property draderexLegacy() As Boolean
        Get
            Return mLegacy
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning Font re-enters this setter through OnFontChanged. The nested call only
            ' records the mode: a runtime that raises FontChanged for every new Font object (Mono
            ' compares the reference) would otherwise assign fonts without end.
            mLegacy = Value
            If mSettingLegacyFont Then Exit Property
            Try
                mSettingLegacyFont = True
                If mLegacy Then
                    Me.Font = New Font("DRADEREX01", 9.75, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
                Else
                    Me.Font = New Font("Arial", 8.25, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
                    ' The 3-D conversion runs only at design time; at run time only the font
                    ' changes.
                    If Me.DesignMode Then ChangeTo3DForm()
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in TelvaRenMDIChildForm:draderexLegacy", ex)
            Finally
                mSettingLegacyFont = False
            End Try
        End Set
    End Property

    Private Sub ChangeTo3DForm()
        Try
            Me.AutoScaleMode = AutoScaleMode.None
            For Each panel As Control In Me.Controls
                If Not TypeOf panel Is draderexPanel Then Continue For
                ' The loop runs backwards because removing a control shifts the indexes of the
                ' controls after it.
                For i As Integer = panel.Controls.Count - 1 To 0 Step -1
                    Dim ctl As Control = panel.Controls(i)
                    If TypeOf ctl Is draderexLine Then
                        panel.Controls.Remove(ctl) 'Get rid of all the draderexLine dividers.
                    ElseIf TypeOf ctl Is draderexTextBox Then
                        Dim tb As draderexTextBox = CType(ctl, draderexTextBox)   'Change the TextBox borders.
                        tb.BorderStyle = BorderStyle.FixedSingle
                    End If
                    ctl.Margin = New Padding(1, 1, 1, 1)
                Next
                ' Only the first draderexPanel in Controls order is converted.
                Exit For
            Next
            Me.Refresh()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in TelvaRenMDIChildForm.ChangeTo3DForm.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any font whose name is not DRADEREX01 makes this set draderexLegacy to False, which replaces
    ''' the font with Arial 8.25. For example, assigning Tahoma 10 leaves the form in Arial 8.25,
    ''' and DRADEREX01 at 12 becomes DRADEREX01 at 9.75.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        Try
            MyBase.OnFontChanged(e)
            If Me.Font.Name.ToUpper = "DRADEREX01" Then
                MyClass.draderexLegacy = True
            Else
                MyClass.draderexLegacy = False
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TelvaRenMDIChildForm:OnFontChanged", ex)
        End Try
    End Sub

    ' I no longer understand why this was necessary.
    ' Our utility developed for THAT error dialog does not show errors
    ' occurring in TerminalServer/Citrix/LogMeIn environments.  This
    ' routine was developed to TRY to patch this hole...
    ''' <summary> 
    ''' A hole in the error protection net in DRADEREX.EXE on Terminal Servers / Citrix or in LogmeIn software
    ''' was discovered - some errors in these environs were NOT throwing errors executing this SDK DLL code.
    ''' So I added a shield in DRADEREX.EXE. But then I found that these same errors DO occur executing SDK code
    ''' in the TERMSERV SDKLauncher.exe !?!  Adding this shield here to combat this problem.
    ''' </summary>
    ''' <param name="errStr"></param>
    ''' <param name="errObj"></param>
    ''' <param name="dlgParent"></param>
    ''' <param name="logToFile"></param>
    ''' <remarks></remarks>
    Public Sub ShowError(errStr As String, Optional errObj As System.Exception = Nothing, Optional dlgParent As Form = Nothing, Optional logToFile As Boolean = False)
        ' If the error dialog itself throws, a plain message box is shown instead, so ShowError
        ' never throws to its caller.
        Try
            If errObj Is Nothing Then
                GarreFenDlg.ShowError(errStr)
            Else
                GarreFenDlg.ShowError(errStr, errObj)
            End If
        Catch ex As Exception
            XtraMessageBox.Show("An error occurred in TelvaRenMDIChildForm.ShowError.  Please make a copy of this error and forward to ClientErrors@vendor.example.  Thank you.")
        End Try
    End Sub

    ''' <summary>
    ''' Typed as Object, so calls such as MdiParent and WindowState on it are late-bound, and a
    ''' missing member fails only at run time.
    ''' </summary>
    Private mTopLevelForm As Object
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property TopLevelForm() As TelvaRenMDIChildForm
        Set(ByVal Value As TelvaRenMDIChildForm)
            mTopLevelForm = Value
        End Set
    End Property

    Private Shared mMdiMainForm As Form
    Public Shared Property MdiMainForm() As Form
        Get
            Return mMdiMainForm
        End Get
        Set(ByVal Value As Form)
            mMdiMainForm = Value
        End Set
    End Property

    Public WithEvents mPanelCtl As draderexPanel
    Public Property PanelCtl() As draderexPanel
        Get
            Return mPanelCtl
        End Get
        Set(ByVal Value As draderexPanel)
            mPanelCtl = Value
        End Set
    End Property

    Private mFormMode As FormMode
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Modal or ModalWizard will cause the Form to become a Modal Form floating over the last Form shown.")> _
    Public Overrides Property draderexFormMode() As FormMode
        Get
            Return mFormMode
        End Get
        Set(ByVal Value As FormMode)
            mFormMode = Value
        End Set
    End Property

    Private WithEvents mContextMenu As New ContextMenuStrip
    Private Shared mCurrentActiveForm As Form
    <System.ComponentModel.Browsable(False)> _
    Public Shared Property CurrentActiveForm() As System.Windows.Forms.Form
        Get
            Return mCurrentActiveForm
        End Get
        Set(ByVal Value As Form)
            mCurrentActiveForm = Value
        End Set
    End Property

    Private Shared mPercentOfContainer As Single = 0.8F

    ' NOTE the basic logic flaw here:  Forms ONLY need to be full screened AFTER they are docked in the MDI.
    '   using ToggledFullScreen calls in this routine can SOMETIMES result in execptions if the form is not shown before calling
    '   his routine.  To Avoid this - always show TelvaRenMDIChildForm Docked in the MDI here BEFORE checking for full screen
    Public Sub ShowForm(Optional FormToShowOnTopOf As TelvaRenMDIChildForm = Nothing)
        Try
            ' MdiMainForm must be set beforehand; if it is Nothing the form is shown as a
            ' top-level window instead of docked.
            Me.MdiParent = mMdiMainForm
            Me.Show()
            ' AutoFullScreen takes priority over placement relative to FormToShowOnTopOf. When
            ' FormToShowOnTopOf is Nothing or docked, the form stays docked in the main window.
            If cUtils.AutoFullScreen Then
                mFullScreenTheForm(Me)
            ElseIf FormToShowOnTopOf IsNot Nothing AndAlso FormToShowOnTopOf.MdiParent Is Nothing Then
                mFloatTelvaRenMDIChildForm(Me)
                If FormToShowOnTopOf.FormBorderStyle = FormBorderStyle.None Then
                    ' Bounds are 80% of the other form's size, offset by 10%. For example, Left
                    ' 100, Width 1000 and Height 800 give Rectangle(200, 80, 800, 640).
                    Me.Bounds = New Rectangle(CInt(FormToShowOnTopOf.Left + FormToShowOnTopOf.Width * 0.1),
                                              CInt(FormToShowOnTopOf.Height * 0.1),
                                              CInt(FormToShowOnTopOf.Width * 0.8),
                                              CInt(FormToShowOnTopOf.Height * 0.8))
                    mFullScreenTheForm(Me)
                ElseIf FormToShowOnTopOf.WindowState = FormWindowState.Maximized Then
                    Me.Bounds = New Rectangle(CInt(FormToShowOnTopOf.Left + FormToShowOnTopOf.Width * 0.1),
                              CInt(FormToShowOnTopOf.Height * 0.1),
                              CInt(FormToShowOnTopOf.Width * 0.8),
                              CInt(FormToShowOnTopOf.Height * 0.8))
                    ' Bounds are set while the form is still Normal, so restoring down from
                    ' Maximized returns to them.
                    Me.WindowState = FormWindowState.Maximized
                ElseIf FormToShowOnTopOf.WindowState = FormWindowState.Normal Then
                    Me.Bounds = FormToShowOnTopOf.Bounds
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ShowForm.", ex)
        End Try
    End Sub

    Private mFormDecoration As FormDecoration
    Public Property AllowSystemMenuClose() As Boolean
        Get
            Try
                Return mFormDecoration.EnableClose
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in TelvaRenMDIChildForm.AllowSystemMenuClose.", ex)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Once the form is disposed or its decoration released, setting this has no
                ' effect.
                If Me.IsDisposed Then Exit Property
                If mFormDecoration Is Nothing Then Exit Property
                With mFormDecoration
                    .EnableClose = Value
                    .UpdateSystemMenu()
                End With
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in TelvaRenMDIChildForm.AllowSystemMenuClose.", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the client area in screen coordinates; override this to print a smaller region.
    ''' </summary>
    Public Overridable Function GetPrintableRectangle() As Drawing.Rectangle
        Return Me.RectangleToScreen(Me.ClientRectangle)
    End Function

    Public WasDockedBeforeFullScreen As Boolean
    ''' <summary>
    ''' Restore and Maximize read these bounds when leaving the borderless state, so whatever makes
    ''' a form full screen must fill them first.
    ''' </summary>
    Public BoundsBeforeFullScreen As Rectangle

    Public mTunnelErrorMsg As TunnelConnectionMsgBox

    Public Delegate Sub DockFloatingForm(FormToDock As TelvaRenMDIChildForm)
    Public Delegate Sub FloatTelvaRenMDIChildForm(FormToFloat As TelvaRenMDIChildForm)
    Public Delegate Sub FullScreenTheForm(FormToFullScreen As TelvaRenMDIChildForm)
    Public Delegate Sub ToggleMdiParentFullScreen()
    Public Delegate Sub UnFullScreenTheForm(FormToUnFullScreen As TelvaRenMDIChildForm)

    ''' <summary>
    ''' The host must assign these shared delegates before any menu command, shortcut or ShowForm
    ''' call runs. Invoking one that is still Nothing throws NullReferenceException.
    ''' </summary>
    Public Shared mToggleMdiParentFullScreen As ToggleMdiParentFullScreen
    Public Shared mFullScreenTheForm As FullScreenTheForm
    Public Shared mUnFullScreenTheForm As UnFullScreenTheForm
    Public Shared mFloatTelvaRenMDIChildForm As FloatTelvaRenMDIChildForm
    Public Shared mDockFloatingForm As DockFloatingForm
    Public mNoModalChildSinceSnapOut As Boolean = False

    ''' <summary>
    ''' PanelCtl is hidden during the change and made visible afterwards, even if it was hidden
    ''' before.
    ''' </summary>
    Public Sub FullScreenTheTopLevelForm(sender As Object, e As EventArgs)
        Dim form As TelvaRenMDIChildForm = DirectCast(mTopLevelForm, TelvaRenMDIChildForm)
        If Not form.PanelCtl Is Nothing Then form.PanelCtl.Visible = False
        mFullScreenTheForm(form)
        If Not form.PanelCtl Is Nothing Then form.PanelCtl.Visible = True
    End Sub
    Private Sub RestoreDownTheTopLevelForm(sender As Object, e As EventArgs)
        Dim form As TelvaRenMDIChildForm = DirectCast(mTopLevelForm, TelvaRenMDIChildForm)
        If Not form.PanelCtl Is Nothing Then form.PanelCtl.Visible = False
        ' No border marks the full-screen state, so leaving it means restoring the border and
        ' BoundsBeforeFullScreen instead of changing WindowState.
        If form.FormBorderStyle = FormBorderStyle.None Then
            form.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            form.Bounds = form.BoundsBeforeFullScreen
        Else
            form.WindowState = FormWindowState.Normal
        End If
        If Not form.PanelCtl Is Nothing Then form.PanelCtl.Visible = True
    End Sub
    Private Sub MinimizeTheTopLevelForm(sender As Object, e As EventArgs)
        mTopLevelForm.WindowState = FormWindowState.Minimized
    End Sub
    Private Sub MaximizeTheTopLevelForm(sender As Object, e As EventArgs)
        Dim form As TelvaRenMDIChildForm = DirectCast(mTopLevelForm, TelvaRenMDIChildForm)
        If Not form.PanelCtl Is Nothing Then form.PanelCtl.Visible = False
        If form.FormBorderStyle = FormBorderStyle.None Then
            form.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            form.Bounds = form.BoundsBeforeFullScreen
        End If
        form.WindowState = FormWindowState.Maximized
        If Not form.PanelCtl Is Nothing Then form.PanelCtl.Visible = True
    End Sub
    Public Sub ChangeSnapState()
        If Me.MdiParent Is Nothing Then
            SnapInTheTopLevelForm(Me, New System.EventArgs)
        Else
            SnapOutTheTopLevelForm(Me, New System.EventArgs)
        End If
    End Sub
    Private Sub SnapOutTheTopLevelForm(sender As Object, e As EventArgs)
        mFloatTelvaRenMDIChildForm(DirectCast(mTopLevelForm, TelvaRenMDIChildForm))
    End Sub
    ''' <summary>
    ''' ActiveControl is captured before PanelCtl is hidden and is refocused only if it is still
    ''' visible afterwards.
    ''' </summary>
    Private Sub SnapInTheTopLevelForm(sender As Object, e As EventArgs)
        Dim form As TelvaRenMDIChildForm = DirectCast(mTopLevelForm, TelvaRenMDIChildForm)
        Dim ctl As Control = Nothing
        Dim canFocus As Boolean
        If Not form.PanelCtl Is Nothing Then
            ctl = form.ActiveControl
            form.PanelCtl.Visible = False
        End If
        ' Full screen is undone before the form is docked.
        If form.FormBorderStyle = FormBorderStyle.None Then mUnFullScreenTheForm(form)
        If form.MdiParent Is Nothing Then mDockFloatingForm(form)
        If Not form.PanelCtl Is Nothing Then
            form.PanelCtl.Visible = True
            canFocus = Not (ctl Is Nothing)
            If canFocus Then canFocus = ctl.Visible
            If canFocus Then ctl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Shared references are cleared only when they still point at this form, so closing a
    ''' background form leaves the active one in place. CrntDraderexForm stays set when it holds an
    ''' outer top-level form.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        Try
            MyBase.OnClosed(e)
            If mCurrentActiveForm Is Me Then
                mCurrentActiveForm = Nothing
                If cUtils.CrntDraderexForm Is Me Then
                    cUtils.CrntDraderexForm = Nothing
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in OnClosed.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Menu states: docked shows only Snap Out and Full Screen enabled. Floating normal enables
    ''' Snap In, Full Screen, Maximize and Minimize. Floating maximized enables Restore and hides
    ''' Maximize. Floating borderless (full screen) disables Full Screen, enables Restore and hides
    ''' Minimize.
    ''' </summary>
    Private Sub mContextMenu_Popup(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mContextMenu.Opening
        Dim isFullScreen As Boolean
        Dim enableMaxV As Boolean
        Dim enableMinV As Boolean
        Dim NoMdiParent As Boolean
        Try
            Dim ctl As Control = ActiveControl
            ' No menu appears while an image acquisition control or PDF viewer is the active
            ' control.
            If ctl IsNot Nothing AndAlso (TypeOf ctl Is AMSImageAcquisition OrElse TypeOf ctl Is PelveLix) Then
                e.Cancel = True
                Return
            End If
            NoMdiParent = mTopLevelForm.MdiParent Is Nothing
            ' A form counts as full screen only when it floats and has no border, the same test
            ' that ToggleFullScreenMode uses.
            isFullScreen = (NoMdiParent AndAlso mTopLevelForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None)
            enableMaxV = (NoMdiParent AndAlso mTopLevelForm.WindowState <> FormWindowState.Maximized)
            enableMinV = NoMdiParent AndAlso Not isFullScreen
            ctxSnapIn.Enabled = NoMdiParent
            ctxSnapOut.Enabled = Not NoMdiParent
            ctxFullScreen.Enabled = Not isFullScreen
            ctxRestore.Enabled = isFullScreen Or (NoMdiParent And mTopLevelForm.WindowState = FormWindowState.Maximized)
            ctxMaximize.Enabled = enableMaxV
            ctxMaximize.Visible = enableMaxV
            ctxMinimize.Visible = enableMinV
            ctxMinimize.Enabled = enableMinV
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in mContextMenu_Popup.", ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' KeyPreview is set in the constructor, so the form sees these keys before the focused control
    ''' does.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            ' While a wizard control is active, every shortcut below is ignored and the base
            ' OnKeyDown does not run either.
            If Me.ActiveControl IsNot Nothing AndAlso TypeOf Me.ActiveControl Is iWizardControl Then Exit Sub
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.L
                    If e.Control Then
                        If e.Shift Then
                            If mTopLevelForm.MdiParent Is Nothing Then
                                SnapInTheTopLevelForm(Me, New System.EventArgs)
                            Else
                                SnapOutTheTopLevelForm(Me, New System.EventArgs)
                            End If
                            e.Handled = True
                        Else
                            ToggleFullScreenMode()
                            e.Handled = True
                        End If
                    End If
                ' A floating form toggles its own full screen; a docked form toggles the main
                ' window through the shared delegate.
                Case Keys.F11
                    If mTopLevelForm.MdiParent Is Nothing Then
                        ToggleFullScreenMode()
                    Else
                        mToggleMdiParentFullScreen()
                    End If
                    e.Handled = True
                Case Keys.F4
                    If e.Control Then
                        ' Ctrl+F4 honours the same EnableClose flag that AllowSystemMenuClose
                        ' sets.
                        If mFormDecoration.EnableClose Then Me.Close()
                    ElseIf e.Alt Then
                        ' The message is posted rather than sent, so the main window closes only
                        ' after this handler returns.
                        If mMdiMainForm IsNot Nothing Then Win32.PostMessage(mMdiMainForm.Handle, Win32.WM_CLOSE, 0, 0)
                    End If
                Case Keys.Enter
                    ' Enter in a multiline text box is marked handled so the base OnKeyDown is
                    ' skipped.
                    If TypeOf Me.ActiveControl Is draderexTextBox Then
                        If DirectCast(Me.ActiveControl, draderexTextBox).Multiline Then
                            e.Handled = True
                        End If
                    ElseIf TypeOf Me.ActiveControl Is draderexDropDown Then
                        ' While the drop-down list is open, Enter skips the base OnKeyDown.
                        If DirectCast(Me.ActiveControl, draderexDropDown).DroppedDown Then Exit Sub
                    End If
            End Select
            If Not e.Handled Then MyBase.OnKeyDown(e)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in TelvaRenMDIChildForm.OnKeyDown.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A docked form is always sent to full screen; only a floating borderless form is taken out of
    ''' it.
    ''' </summary>
    Public Sub ToggleFullScreenMode()
        If mTopLevelForm.mdiparent Is Nothing AndAlso mTopLevelForm.FormBorderStyle = FormBorderStyle.None Then
            mUnFullScreenTheForm(mTopLevelForm)
        Else
            mFullScreenTheForm(mTopLevelForm)
        End If
    End Sub


End Class

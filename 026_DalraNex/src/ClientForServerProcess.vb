' Manages one screen process driven by a remote server on a given port. The constructor gets a
' channel from the tunnel manager and connects it. It also subscribes ProcessServersCommand to the
' byte converter's ProcessCommands event, fills the property-name tables and builds the main form
' with its event handlers attached. TerminateThisClientForServerProcess reports the end of the
' process to the host through the MenuOptFinishedLoading and ShutDown delegates, so those must be
' assigned before it runs. Dispose undoes the constructor's wiring and then closes every form
' reachable from MainForm and colFormFileInfos through CloseAndDisposeForms.
#Region "Imports"


Imports Draderex.Utils
Imports System.windows.forms
Imports System.ComponentModel
Imports System.Threading


Imports MileVan
Imports DevExpress.XtraEditors
Imports SoltaVel
Imports SoltaVel.ConvertToDRADEREXMask
Imports IMainInterface
Imports DalreLix
Imports SolvoVia.SolvoVia
#End Region

<CLSCompliant(True)> _
Partial Public NotInheritable Class ClientForServerProcess : Implements IDisposable

#Region "Declarations"

    Public Event OpenTextViewer As OpenTextViewerEventHandler
#Region "PassFuncs"

    ''' <summary>
    ''' Shared, so one value is seen by every instance of this class in the application.
    ''' </summary>
    Public Shared mDataDictionaryAvailable As Boolean

    Private mFirstShowScreen As Boolean = True
    Private mUnFullScreenMessageShown As Boolean
    ''' <summary>
    ''' Shared and overwritten by each constructor call, so all instances see the collection passed
    ''' to the most recently constructed one.
    ''' </summary>
    Public Shared mVersionInterfaces As Draderex.Utils.VersionInterfaces


#End Region

#Region "Properties"

    'Properties 
    Private mProgressBarCancelled As Boolean


    Private mChangeFullScreenMode As ChangeScreenModeEnum = ChangeScreenModeEnum.DoNotChange
    ''' <summary>
    ''' Nothing means no error. TerminateThisClientForServerProcess treats any other value, an empty
    ''' string included, as a fatal error.
    ''' </summary>
    Private mShutDownError As String = Nothing
    Public Property ShutDownError() As String
        Get


            Return mShutDownError
        End Get
        Set(ByVal Value As String)

            mShutDownError = Value

        End Set
    End Property
    Private mAbortedByServerProc As Boolean
    Public Property AbortedByServerProc() As Boolean
        Get
            Return mAbortedByServerProc
        End Get
        Set(ByVal Value As Boolean)
            mAbortedByServerProc = Value
        End Set
    End Property

    Private mFatalErrorShown As Boolean
    Public Property FatalErrorShown() As Boolean
        Get
            Return mFatalErrorShown
        End Get
        Set(ByVal Value As Boolean)
            mFatalErrorShown = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only from outside. TerminateThisClientForServerProcess sets it, and CloseAndDisposeForm
    ''' copies it into each form's shutDownOnError.
    ''' </summary>
    Private mHasFatalError As Boolean
    Public ReadOnly Property HasFatalError() As Boolean
        Get
            Return mHasFatalError
        End Get
    End Property


    Private mTypeAhead As KeyBoardHook
    ''' <summary>
    ''' Marked CLSCompliant(False) so the class-level CLSCompliant(True) does not require
    ''' KeyBoardHook to be CLS-compliant.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property TypeAhead() As KeyBoardHook
        Get
            Return mTypeAhead
        End Get
        Set(ByVal Value As KeyBoardHook)
            mTypeAhead = Value
        End Set
    End Property

    Private mClosing As Boolean
    Public Property Closing() As Boolean
        Get
            Return mClosing
        End Get
        Set(ByVal Value As Boolean)
            mClosing = Value
        End Set
    End Property

    Private Const AssistorPercentChange As Single = 0.93F
    Private mStackModalOnModalFlag As Boolean
    Private mBlockNeedRows As Boolean
    Private mSnappedOut As Boolean
    Private mEatKeyPressed As Boolean

    ''' <summary>
    ''' Table of 11 rows by 2 columns. Column 0 holds a property name and column 1 its type name as
    ''' a string. CreatePropertyTables fills rows 0 to 5, and rows 6 to 10 stay Nothing.
    ''' </summary>
    Private propertyTblGrid(10, 1) As Object
    ''' <summary>
    ''' Table of 2 by 2 with the same name/type layout. Only row 0 is filled.
    ''' </summary>
    Private propertyTblLookupTB(1, 1) As Object
    Private mbSelectFormFailed As Boolean
    Private TempMessage As Boolean
    Private oAgentProxySvr As MileVan.AgentProxyServer
    Private WithEvents oAgentSocketChannelManager As SocketChannelManager
    Private mAppsPath As New DRADEREXApplicationDirectory

    Public Event UpdateWriteLock As UpdateWriteLockEventHandler
    Public Event UpdateStatusBarInsertMode As UpdateStatusBarInsertModeEventHandler

    Private mByteConvOut As New ByteConvOut
    ''' <summary>
    ''' VB array bounds are inclusive, so this buffer holds 1401 bytes, indexes 0 to 1400. The
    ''' position pointer on the next line starts at 0.
    ''' </summary>
    Private mByteBuffer(1400) As Byte
    Private mByteBufferPointer As Integer = 0
    Private oFormFileInfo As IMainInterface.clsModBase
    ''' <summary>
    ''' Captured in the constructor from the creating thread. It is Nothing if that thread has no
    ''' synchronization context installed.
    ''' </summary>
    Public WinFormSyncContext As SynchronizationContext
    Private TunnelMgr As TunnelManager
    Private WithEvents Channel As ClientChannelManager
    ''' <summary>
    ''' Dispose disconnects the channel only while this is True. When it is False, Dispose leaves
    ''' the Channel reference in place.
    ''' </summary>
    Public ChannelConnected As Boolean = False
    Private oUtils As New cUtils
    Private oByteConv As New ByteConv
    Private shiftKeyDown As Boolean
    Private mMenuOptFinishedLoading As MenuOptionFinishedLoadingDelegate
    Private mPassword As PasswordDelegate
    Private mToken As Integer
    Private mShutDown As ShutDownDelegate
    Private mToggleAutoFullScreen As ToggleAutoFullScreenDelegage
    Private mMainForm As draderexFormBase
    Private mActiveForm As draderexFormBase
    Public mFormToPositionOver As draderexFormBase
    Private mLastVisibleForm As draderexFormBase
    Private mFinishedLoading As Boolean
    Private mColFormFileInfos As AmsMods
    Private oCrntFormFileInfo As IMainInterface.clsModBase
    Private mAmsFormPropertyExtention As New AmsFormPropertyExtention
    Private mParent As Object
    Private mMdiParentForm As DalreLix.DalreLix
    Private mIsJob As Boolean
    Private mTraceEnabled As Boolean
    Private WithEvents mKeyboard As amsKeyboardControl
    Private mFormFileName As String = ""
    Private mMenuOption As String = ""
    Private mPortNumber As Integer
    Private mJobRequestFlag As Boolean
    Private mDoingRoundTrip As Boolean
    Private mScreenWriteCount As Integer
    Private mControlThatCausedSendToServer As iDraderexBufferControl = Nothing
    Private mDeferWriteFlag As String = ""
    Private mLoadingScreen As Boolean
    Private mSavedField As iDraderexBufferControl

    ''' <summary>
    ''' Shared, so every instance uses the same ScreenUtils object.
    ''' </summary>
    Private Shared ScreenUtils As New IMainInterface.ScreenUtils

    Public Property MenuOptFinishedLoading() As MenuOptionFinishedLoadingDelegate
        Get
            Return mMenuOptFinishedLoading
        End Get
        Set(ByVal Value As MenuOptionFinishedLoadingDelegate)
            mMenuOptFinishedLoading = Value
        End Set
    End Property

    Public Property Password() As PasswordDelegate
        Get
            Return mPassword
        End Get
        Set(ByVal Value As PasswordDelegate)
            mPassword = Value
        End Set
    End Property

    Public Property Token() As Integer
        Get
            Return mToken
        End Get
        Set(ByVal Value As Integer)
            mToken = Value
        End Set
    End Property

    Public Property ShutDown() As ShutDownDelegate
        Get
            Return mShutDown
        End Get
        Set(ByVal Value As ShutDownDelegate)
            mShutDown = Value
        End Set
    End Property

    Public Property ToggleAutoFullScreen() As ToggleAutoFullScreenDelegage
        Get
            Return mToggleAutoFullScreen
        End Get
        Set(ByVal Value As ToggleAutoFullScreenDelegage)
            mToggleAutoFullScreen = Value
        End Set
    End Property

    Public Property MainForm() As draderexFormBase
        Get
            Return mMainForm
        End Get
        Set(ByVal Value As draderexFormBase)
            mMainForm = Value
        End Set
    End Property

    Public Property ActiveForm() As draderexFormBase
        Get
            Return mActiveForm
        End Get
        Set(ByVal Value As draderexFormBase)
            mActiveForm = Value
        End Set
    End Property

    Public Property LastVisibleForm() As draderexFormBase
        Get
            Return mLastVisibleForm
        End Get
        Set(ByVal Value As draderexFormBase)
            mLastVisibleForm = Value
        End Set
    End Property

    Public Property FinishedLoading() As Boolean
        Get
            Return mFinishedLoading
        End Get
        Set(ByVal Value As Boolean)
            mFinishedLoading = Value
        End Set
    End Property

    Public Property colFormFileInfos() As AmsMods
        Get
            Return mColFormFileInfos
        End Get
        Set(ByVal Value As AmsMods)
            mColFormFileInfos = Value
        End Set
    End Property

    Public ReadOnly Property CrntFormFileInfo() As IMainInterface.clsModBase
        Get
            Return oCrntFormFileInfo
        End Get
    End Property

    Public ReadOnly Property DraderexFormPropertyExtention() As AmsFormPropertyExtention
        Get
            Return mAmsFormPropertyExtention
        End Get
    End Property

    Public Property Parent() As Object
        Get
            Return mParent
        End Get
        Set(ByVal Value As Object)
            mParent = Value
        End Set
    End Property

    Public Property MdiParentForm() As Form
        Get
            Return mMdiParentForm
        End Get
        Set(ByVal Value As Form)
            ' Nothing is accepted. Any form that is not an DalreLix throws InvalidCastException.
            mMdiParentForm = CType(Value, DalreLix.DalreLix)
        End Set
    End Property

    Public Property IsJob() As Boolean
        Get
            Return mIsJob
        End Get
        Set(ByVal Value As Boolean)
            mIsJob = Value
        End Set
    End Property

    Public Property TraceEnabled() As Boolean
        Get
            Return mTraceEnabled
        End Get
        Set(ByVal Value As Boolean)
            mTraceEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the value, the setter resets the shared current form file name and screen
    ''' name to empty strings and puts the menu option in the main form's caption. MainForm must
    ''' already exist, or the caption line throws.
    ''' </summary>
    Public Property MenuOption() As String
        Get
            Return mMenuOption
        End Get
        Set(ByVal Value As String)
            mMenuOption = Value
            cUtils.CrntMenuOpt = mMenuOption
            cUtils.CrntFormFileName = ""
            cUtils.CrntScreenName = ""
            MainForm.Text = mMenuOption
        End Set
    End Property

    Public Property PortNumber() As Integer
        Get
            Return mPortNumber
        End Get
        Set(ByVal Value As Integer)
            mPortNumber = Value
        End Set
    End Property

    Public Event onFormCanCloseStateChanged As onFormCanCloseStateChangedEventHandler

    Public Property Environ As Draderex.Utils.cEnvironment

    Public Property FieldEditRulesHandler As FieldEditRulesHandler

    ''' <summary>
    ''' Each step is wrapped in one Try, so a failure part way shows an error dialog and the
    ''' constructor still returns. The object may then be half built, for example with no channel or
    ''' a Nothing MainForm. The finally block always logs the port.
    ''' </summary>
    Public Sub New(ByVal pParent As DalreLix.DalreLix, ByVal Port As Integer, ByVal TunnelManager As TunnelManager, ByVal AgentProxyServer As AgentProxyServer, ByVal userLogin As Draderex.Utils.Connection, ByVal env As Draderex.Utils.cEnvironment, ByVal VersionIntCol As Draderex.Utils.VersionInterfaces)
        'Sets up the new process for the passed port
        Dim oForm As draderexFormBase
        Dim e As Exception
        If mTraceEnabled = True Then
            GarreFenDlg.LogMessage("In cClientForServerProcess:New")
        End If
        Try

            GarreFenDlg.LogMessage("New ClientForServerProcess. Server's port " & Port)

            ' Taken first, before any other setup, so it reflects the thread that constructs the
            ' process.
            WinFormSyncContext = SynchronizationContext.Current

            mVersionInterfaces = VersionIntCol

            mMdiParentForm = pParent
            mPortNumber = Port

            TunnelMgr = TunnelManager
            oAgentProxySvr = AgentProxyServer
            Environ = env
            mByteConvOut.TraceEnabled = mTraceEnabled

            FieldEditRulesHandler = New FieldEditRulesHandler(Me, TraceEnabled)
            ' Subscribed here and removed in Dispose before the converter reference is dropped.
            AddHandler oByteConv.ProcessCommands, AddressOf ProcessServersCommand

            mColFormFileInfos = New AmsMods


            ' The channel is connected synchronously. Plain-text message type and appended-data
            ' notification are configured only after the connect call returns.
            Channel = TunnelMgr.CreateChannel(mPortNumber)
            'Task 7009 - Added Code to wait to connect
            Channel.ConnectToRemoteHost()
            Channel.ChannelMessageType = ClientChannelManager.MessageType.PlainText
            Channel.DataavailableNotificationOption = ClientChannelManager.DataavailableNotificationOptions.DataIsAppended

            GarreFenDlg.LogMessage("Channel state " & Channel.ChannelConnectionState)

            CreatePropertyTables()

            mMainForm = New draderexFormBase

            ' Back-link that lets the form reach this process object.
            mMainForm.mClientForServerProcess = Me

            oForm = mMainForm


            oForm.draderexLegacy = False

            ' The original design rectangle is 690 by 583 at 15,15, while the client area starts
            ' at 682 by 556.
            oForm.draderexOriginalDimensions = New Rectangle(15, 15, 690, 583)
            oForm.ClientSize = New Size(682, 556)
            oForm.Font = New System.Drawing.Font("Arial", 8.25!)
            oForm.Name = ""
            oForm.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultBounds
            oForm.Tag = ""
            oForm.Text = ""
            ' Attaches this class's form handlers. RemoveFormEventHandlers detaches them when the
            ' form is closed.
            AddFormEventHandlers(mMainForm)
            oForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Clears only the local alias. mMainForm still holds the form.
            oForm = Nothing



        Catch e
            ' The field initializer runs before this constructor body, so the first branch is
            ' taken unless the extension has been cleared.
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred creating a new Screen Process", e, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred creating a new Screen Process", e, MenuOption)
            End If
        Finally
            GarreFenDlg.LogMessage("New ClientForServerProcess (Exiting) , Port " & mPortNumber)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the name/type pairs in the two property tables declared above. Any exception is shown
    ''' in an error dialog instead of being raised.
    ''' </summary>
    Private Sub CreatePropertyTables()
        Try
            propertyTblGrid(0, 0) = "mDraderexAllowAddNewRows"
            propertyTblGrid(0, 1) = "Boolean"
            propertyTblGrid(1, 0) = "AllowEditing"
            propertyTblGrid(1, 1) = "Boolean"
            propertyTblGrid(2, 0) = "AllowDelete"
            propertyTblGrid(2, 1) = "Boolean"
            propertyTblGrid(3, 0) = "draderexMaxSelectionRows"
            propertyTblGrid(3, 1) = "Integer"
            propertyTblGrid(4, 0) = "SortOrderStr"
            propertyTblGrid(4, 1) = "String"
            propertyTblGrid(5, 0) = "draderexPrimarySortCol"
            propertyTblGrid(5, 1) = "Int32"

            propertyTblLookupTB(0, 0) = "draderexDataSource"
            propertyTblLookupTB(0, 1) = "String"

        Catch e As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred creating property tables", e, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred creating property tables", e, MenuOption)
            End If
        Finally
        End Try
    End Sub

    Private Sub TerminateThisClientForServerProcess()

        Try
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("In ClientForServerProcess:TerminateThisClientForServerProcess")
            End If

            ' Set before the delegates run, so a host that reacts by disposing this object sees
            ' HasFatalError already True when the forms are closed.
            If ShutDownError IsNot Nothing Then
                mHasFatalError = True
            End If
            ' Makes sure the finished-loading callback fires before ShutDown even when loading was
            ' cut short. If either delegate is unassigned, Invoke throws and the catch shows an
            ' error dialog.
            If mFinishedLoading = False Then
                mMenuOptFinishedLoading.Invoke(Me)
            End If
            ' Identifies this process to the host by its menu option and port.
            mShutDown.Invoke(MenuOption, False, PortNumber)
        Catch e As Exception
            If mAmsFormPropertyExtention IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred in TerminateThisClientForServerProcess", e, MenuOption, mAmsFormPropertyExtention.ScreenName)
            Else
                GarreFenDlg.ShowError("An error occurred in TerminateThisClientForServerProcess", e, MenuOption)
            End If
        Finally
            If mTraceEnabled = True Then
                GarreFenDlg.LogMessage("Exit ClientForServerProcess:TerminateThisClientForServerProcess")
            End If

        End Try

    End Sub


#End Region

#Region "Dispose"
    ''' <summary>
    ''' Set only at the end of a complete pass through Dispose. If an exception interrupts that
    ''' pass, it stays False and a later call starts again from the top, with some fields already
    ''' cleared.
    ''' </summary>
    Private disposedValue As Boolean        ' To detect redundant calls


    ''' <summary>
    ''' Releases references in a fixed order. The channel goes first, then the byte converter
    ''' subscription, then all forms, then module information and the edit-rules handler. Repeat
    ''' calls after a successful pass do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Try


            If Not Me.disposedValue Then

                If ChannelConnected = True Then
                    Channel.DisconnectFromRemoteHost()
                    Channel = Nothing
                End If
                TunnelMgr = Nothing
                oAgentProxySvr = Nothing
                oAgentSocketChannelManager = Nothing
                oUtils = Nothing
                mByteConvOut = Nothing
                mByteBuffer = Nothing


                mLastVisibleForm = Nothing
                mActiveForm = Nothing
                mMdiParentForm = Nothing
                mAppsPath = Nothing
                mKeyboard = Nothing

                ' Unsubscribes before dropping the reference, so the converter's event no longer
                ' holds a delegate that points back at this instance.
                If Not oByteConv Is Nothing Then
                    RemoveHandler oByteConv.ProcessCommands, AddressOf ProcessServersCommand
                    oByteConv = Nothing
                End If

                ' Must run before colFormFileInfos is cleared at the end of Dispose, because it
                ' walks that collection to find the forms to close. It also clears the collection
                ' itself, so the later Clear acts on an empty collection.
                CloseAndDisposeForms()

                mAmsFormPropertyExtention = Nothing
                If Not oCrntFormFileInfo Is Nothing Then
                    oCrntFormFileInfo.Dispose()
                    oCrntFormFileInfo = Nothing
                End If
                If Not oFormFileInfo Is Nothing Then
                    oFormFileInfo.Dispose()
                    oFormFileInfo = Nothing
                End If

                If Not colFormFileInfos Is Nothing Then
                    colFormFileInfos.Clear()
                    colFormFileInfos = Nothing
                End If
                If (Not Me.FieldEditRulesHandler Is Nothing) Then
                    Me.FieldEditRulesHandler.Dispose()
                    Me.FieldEditRulesHandler = Nothing
                End If
                mSavedField = Nothing
                mControlThatCausedSendToServer = Nothing

                TunnelMgr = Nothing
                GC.SuppressFinalize(Me)
                Me.disposedValue = True
            End If

        Catch ex As Exception
            ' Any error during disposal is shown with its message and stack trace, and then
            ' swallowed.
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in ClientForServerProcess:Dispose. Please save a copy of this error message and notify DRADEREX." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "DRADEREX Error!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

        End Try
    End Sub

#Region " IDisposable Support "


    ''' <summary>
    ''' Closes the main form first. It then walks each file DLL entry in colFormFileInfos and each
    ''' form-information entry inside it, closing live forms and disposing every information object.
    ''' Entries whose form is Nothing or already disposed skip only the close step.
    ''' </summary>
    Private Sub CloseAndDisposeForms()
        Dim oModFileInfo As AmsFormPropertyExtention
        Dim fileInfoEntry As DictionaryEntry
        Dim kvp As DictionaryEntry
        Dim oFileDllInfo As AmsFormFileDllInfo
        Try
            Try
                ' Taking PanelCtl out of the Controls collection means disposing the main form no
                ' longer disposes the panel along with it.
                If (MainForm.Controls.Contains(MainForm.PanelCtl)) Then
                    MainForm.Controls.Remove(MainForm.PanelCtl)
                End If
                MainForm.PanelCtl = Nothing
                ' MainForm is a property passed ByRef. VB copies the value back after the call, so
                ' when CloseAndDisposeForm completes, MainForm is left Nothing.
                CloseAndDisposeForm(MainForm)

                If Not colFormFileInfos Is Nothing Then
                    For Each fileInfoEntry In colFormFileInfos
                        oFileDllInfo = fileInfoEntry.Value
                        If Not oFileDllInfo Is Nothing Then
                            For Each kvp In oFileDllInfo.AmsFormInformation
                                oModFileInfo = kvp.Value
                                If Not oModFileInfo Is Nothing Then
                                    If Not oModFileInfo.Form Is Nothing AndAlso Not oModFileInfo.Form.IsDisposed Then

                                        If Not oModFileInfo.Form.PanelCtl Is Nothing Then
                                            ' Unhooks the panel's click handler so the disposed
                                            ' panel no longer references this instance.
                                            RemoveHandler oModFileInfo.Form.PanelCtl.Click, AddressOf HideKeyboardBecauseOfClick
                                        End If
                                        CloseAndDisposeForm(oModFileInfo.Form)
                                    End If

                                    oModFileInfo.Dispose()
                                End If

                            Next
                            ' Each file entry's inner collection is emptied before the entry
                            ' itself is disposed.
                            oFileDllInfo.AmsFormInformation.Clear()
                            oFileDllInfo.Dispose()
                        End If
                    Next
                End If
                colFormFileInfos.Clear()

            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in CloseFormsForTerminatingServerProcess.", ex)
            End Try
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' ByRef, so setting Form to Nothing at the end also clears the caller's variable or writable
    ''' property. Each step depends on the one before it, and an exception skips the rest and shows
    ''' an error dialog.
    ''' </summary>
    Private Sub CloseAndDisposeForm(ByRef Form As draderexFormBase)
        Try

            ' Both flags are set before Close, so they are already in place when the form's close
            ' path runs.
            Form.ShutDownFromServer = True
            Form.shutDownOnError = HasFatalError
            ' Modal forms hosted by this form are removed before the form itself is closed.
            If Form.draderexHostingModalControls Then
                ' remove each modal form
                Form.RemoveModalForms(True)
            End If

            ' Prevents the shared current-form reference from pointing at a form about to be
            ' disposed.
            If Form Is cUtils.CrntDraderexForm Then
                cUtils.CrntDraderexForm = Nothing
            End If


            ' Handlers are detached before Close, so events raised while the form closes no longer
            ' reach this class's methods.
            RemoveFormEventHandlers(Form)

            Form.Close()
            Form.Dispose()

            Form = Nothing


        Catch e As Exception
            GarreFenDlg.ShowError("An error occurred in CloseFormForTerminatingServerProcess.", e)

        End Try

    End Sub

    ''' <summary>
    ''' Returns at once for Nothing. Otherwise it detaches control-level handlers first and then the
    ''' form-level ones attached by AddFormEventHandlers. Removing a handler that was never added
    ''' has no effect, so calling this twice does no harm.
    ''' </summary>
    Private Sub RemoveFormEventHandlers(ByVal draderexForm As draderexFormBase)
        'set eventhandlers for the amsform
        Dim e As Exception
        Try

            If draderexForm Is Nothing Then
                Return
            End If

            With draderexForm
                RemoveFormControlEventHandlers(draderexForm)

                RemoveHandler .ProcessAmsBufferControl, AddressOf ProcessBuffControl
                RemoveHandler .cmdFKeyClick, AddressOf FKeyClicked
                RemoveHandler .KeyDown, AddressOf AMSFormKeyDown
                RemoveHandler .Enter, AddressOf AmsFormEnter
                RemoveHandler .Activated, AddressOf AmsFormActivate
                RemoveHandler .Resize, AddressOf AmsFormResize
                RemoveHandler .Click, AddressOf amsFormClick
                ' Enter carries two handlers from this class, and each one is removed separately.
                RemoveHandler .Enter, AddressOf SetCloseButtonState
            End With
        Catch e
            GarreFenDlg.ShowError("An error occurred in RemoveFormHandlers.", e)
        Finally


        End Try
    End Sub

#End Region

#End Region

#End Region

End Class

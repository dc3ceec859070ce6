Imports System.Runtime.InteropServices
Imports Draderex.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' Enables or greys the Close command in the system menu of the wrapped control's window.
''' </summary>
Public Class FormDecoration
    Implements IDisposable
    '	Description:    Implement form member operations
    '	Inputs:         None
    '	Returns:        None
    '	Notes:	        None

#Region "Members and Cosntants "

#Region "Members"
    Private mblnDisposed As Boolean = False
    Private mControl As Control

    '	Description:    Current form object for which form decoration	will be done
    '   Inputs/Returns: None
    '	Notes:	        None
#End Region 'Members

#Region "Constants"
#End Region 'Constants

#End Region 'Members and Cosntants

#Region "Constructor"

    ''' <summary>
    ''' The control is only referenced. Dispose does not dispose it.
    ''' </summary>
    Public Sub New(ByVal c As Control)

        mControl = c

    End Sub

#End Region 'Constructor

#Region "Properties"

#Region "Toolbar Config"
    Private mblnEnableMaximize As Boolean = True
    Public Property EnableMaximize() As Boolean
        Get
            Return mblnEnableMaximize
        End Get
        Set(ByVal value As Boolean)
            mblnEnableMaximize = value
        End Set
    End Property

    Private mblnEnableClose As Boolean = True
    ''' <summary>
    ''' A change takes effect only when UpdateSystemMenu is next called.
    ''' </summary>
    Public Property EnableClose() As Boolean
        Get
            Return mblnEnableClose
        End Get
        Set(ByVal value As Boolean)
            mblnEnableClose = value
        End Set
    End Property

#End Region 'Toolbar Config

#End Region 'Properties

#Region "Methods"

#Region "System Menu"
    ''' <summary>
    ''' Returns False without changing anything when there is no control, no handle or no system
    ''' menu. Any exception shows a dialog and also returns False.
    ''' </summary>
    Public Function UpdateSystemMenu() As Boolean
        Try
            If IsNothing(mControl) Then
                Return False
            End If

            ' Reading Handle creates the window handle if it does not exist yet.
            If mControl.Handle.Equals(IntPtr.Zero) Then
                Return False
            End If

            ' False keeps the window's current menu rather than reverting it to the default.
            Dim hMenu As IntPtr = Win32.GetSystemMenu(mControl.Handle, False)

            If hMenu.Equals(IntPtr.Zero) Then
                Return False
            End If

            If Not UpdateSystemMenuItem(hMenu, Win32.SC_CLOSE, mblnEnableClose) Then
                ' Thrown so the catch below shows the dialog and returns False.
                Throw New System.Exception("UpdateSystemMenuItem failed for Close.")
            End If

            ' Redraws the frame so the new enabled or greyed state shows at once.
            If Not Win32.DrawMenuBar(mControl.Handle) Then
                Return False
            End If

            ' The parent is identified as an MDI client by its type name. A 200 pixel high
            ' strip of it is repainted, together with its children.
            If Not mControl.Parent Is Nothing AndAlso mControl.Parent.GetType().Name() = "MdiClient" Then
                mControl.Parent.Invalidate(New Rectangle(0, 0, mControl.Parent.Width, 200), True)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in FormDecoration.UpdateSystemMenu.", ex)
            Return False
        End Try
        Return True
    End Function

    '	Description:    Set attributes of menu items.
    '   Inputs:         hMenu - Handle to Menu
    '                   intMenuItem - The Menu item
    '					blnEnable - true/false
    '   Returns:        True - Success; False - Failure
    '	Notes:	        Enable/Disable Close of Form Control Menu
    Private Function UpdateSystemMenuItem(ByVal hMenu As IntPtr, ByVal intMenuItem As Integer, ByVal blnEnable As Boolean) As Boolean
        Try
            Dim mi As Win32.MENUITEMINFO
            ' cbSize must hold the structure size before the call. MIIM_STATE limits both the
            ' read and the write to fState.
            mi.cbSize = Marshal.SizeOf(mi)
            mi.fMask = Win32.MIIM_STATE

            ' False means intMenuItem is a command identifier such as SC_CLOSE, not a
            ' position.
            If Not Win32.GetMenuItemInfo(hMenu, intMenuItem, False, mi) Then
                Return (False)
            End If

            Dim dwFlags As Integer
            dwFlags = IIf(blnEnable, Win32.MFS_ENABLED, Win32.MFS_GRAYED)

            ' SetMenuItemInfo is called only when the state differs from the wanted flag.
            If (mi.fState And Win32.MFS_GRAYED) <> dwFlags Then
                mi.fState = (mi.fState And Not Win32.MFS_GRAYED) Or dwFlags

                If Not Win32.SetMenuItemInfo(hMenu, intMenuItem, False, mi) Then
                    Return (False)
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FormDecoration:UpdateSystemMenuItem", ex)
            Return False
        Finally

        End Try

        Return True
    End Function
#End Region 'System Menu	

    '	Description:    Dispose the object. Implements IDispose.
    '	Inputs:			none
    '	Return:			none
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Catch oex As Exception
            GarreFenDlg.ShowError("An error occurred in FormDecoration:Dispose", oex)
        End Try
    End Sub

    '	Description:    Dispose the object.
    '	Inputs:			disposing - Indicates whether the function call has
    '					originated from the Garbage Collector or the application
    '	Return:			none
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The flag makes repeated calls do nothing after the first.
            If Not mblnDisposed Then

                If disposing Then

                End If

                mblnDisposed = True
            End If
        Catch oex As Exception
            GarreFenDlg.ShowError("An error occurred in FormDecoration:Dispose", oex)
        End Try
    End Sub

#End Region 'Methods  

End Class

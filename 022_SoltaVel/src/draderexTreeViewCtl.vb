' Tree view control that implements iDraderexControl by keeping a grid column, row, name, number
' and a design-time bounds rectangle. When the designer moves or resizes the control,
' OnLocationChanged and OnResize copy its current bounds into that rectangle, so the rectangle
' keeps the designed layout at run time. FontIndex takes a font from a shared font list and writes
' the resulting size into the user settings. EnsureVisibleWithoutRightScrolling calls into user32
' to bring a node into view and then scrolls the tree back to its left edge.
Imports Draderex.Utils

<System.Drawing.ToolboxBitmap(GetType(draderexTreeViewCtl), "Treeview.bmp")> _
Public Class draderexTreeViewCtl
    Implements iDraderexControl

    ''' <summary>
    ''' Mirrors the Win32 SCROLLINFO layout field by field, in order, so it can be passed by
    ''' reference to GetScrollInfo; cbSize must hold the marshalled size before the call.
    ''' </summary>
    Public Structure SCROLLINFO
        Public cbSize As Int32
        Public fMask As Int32
        Public nMin As Int32
        Public nMax As Int32
        Public nPage As Int32
        Public nPos As Int32
        Public nTrackPos As Int32
    End Structure

    Private Declare Auto Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Int32, _
        ByVal wParam As Int32, ByVal lParam As Int32) As Int32
    Public Declare Auto Function GetScrollInfo Lib "user32.dll" (ByVal hWnd As Int32, _
        ByVal n As Int32, ByRef lpScrollInfo As SCROLLINFO) As Int32
    Private Const WM_HSCROLL = 276
    Private Const SB_LEFT = 6
    Private Const SB_RIGHT = 7
    Private Const SB_HORZ = 0       ' Flags for GetScrollBar API call
    Private Const SB_VERT = 1
    Private Const SB_CTL = 2
    ''' <summary>
    ''' Mask bit that asks GetScrollInfo to fill in only nPos.
    ''' </summary>
    Private Const SIF_POS As Long = &H4L
    Private Const SIF_PAGE As Long = &H2L
    Private Const SIF_RANGE As Long = &H1L
    Private Const SIF_TRACKPOS As Long = &H10L

    'Implementation of iDraderexControl
    Private mColumn As Integer
    Private mName As String
    Private mNumber As Integer
    Private mOriginalDimensions As Rectangle
    Private mRow As Integer
    'end of iDraderexControl
    Private mFontIndex As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.EnableNotifyMessage, True)
        ' Double buffering, with all painting done in WM_PAINT, reduces flicker, and ResizeRedraw
        ' repaints the whole control on every resize.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    'Implementation of iDraderexControl

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid and from designer-generated code, so only the move and resize
    ''' handlers, or code, set this value.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property draderexOriginalDimensions() As Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property FontIndex() As Integer
        Get
            Return mFontIndex
        End Get
        Set(ByVal Value As Integer)
            mFontIndex = Value
            ' The index selects an entry from the shared font list. The font must be assigned
            ' before the next line so that the saved size is the new one.
            Me.Font = Common.GridFontList(mFontIndex).RegFont
            UserSettingsSavedInDatabaseOnServer.UserSettings.TreeViewFontSize = Me.Font.Size
        End Set
    End Property

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)
        Try
            ' Only moves made in the designer update the stored bounds, so at run time the
            ' rectangle keeps the designed position and size. Errors are shown in a dialog rather
            ' than passed to the caller.
            If Me.DesignMode Then
                mOriginalDimensions.X = Left
                mOriginalDimensions.Y = Top
                mOriginalDimensions.Width = Width
                mOriginalDimensions.Height = Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTreeView.OnLocationChanged", ex)
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Try
            ' Same capture as in OnLocationChanged, because a resize alone changes Width and
            ' Height without raising a location change.
            If Me.DesignMode Then
                mOriginalDimensions.X = Left
                mOriginalDimensions.Y = Top
                mOriginalDimensions.Width = Width
                mOriginalDimensions.Height = Height
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTreeView.OnResize", ex)
        End Try
    End Sub

    Public Sub EnsureVisibleWithoutRightScrolling(ByVal node As System.Windows.Forms.TreeNode)
        Dim yScrollData As New SCROLLINFO
        ' GetScrollInfo reads cbSize to learn the structure's size, and fMask limits the reply to
        ' the scroll position.
        yScrollData.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(SCROLLINFO))
        yScrollData.fMask = SIF_POS
        Try
            ' EnsureVisible may scroll the tree horizontally as well as vertically to reveal the
            ' node.
            node.EnsureVisible()
            GetScrollInfo(Me.Handle.ToInt32, SB_HORZ, yScrollData)
            ' A position above zero means the view is shifted right, and SB_LEFT scrolls it to the
            ' far left. For example, nPos 40 returns to 0, while nPos 0 sends no message.
            If yScrollData.nPos > 0 Then
                SendMessage(Me.Handle, WM_HSCROLL, SB_LEFT, 0)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in draderexTreeView:EnsureVisibleWithoutRightScrolling", ex)
        Finally
        End Try
    End Sub

End Class

' Panel that carries the iDraderexControl placement values (name, number, row, column and original
' bounds) plus a few references hidden from the designer. In design mode each move or resize
' copies the current bounds into draderexOriginalDimensions, so the value serialized with the form
' matches the designed layout. At run time those handlers leave the stored bounds unchanged. The
' constructor switches the panel to double-buffered user painting.
Option Strict On

<System.Drawing.ToolboxBitmap(GetType(draderexPanel), "Panel.bmp")> _
Partial Public Class draderexPanel
    Inherits Panel
    Implements iDraderexControl

    ''' <summary>
    ''' Serialized with the form even though it is hidden from the property grid.
    ''' </summary>
    Private mPanelsLastParent As Form
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexPanelsLastParent() As Form
        Get
            Return mPanelsLastParent
        End Get
        Set(ByVal Value As Form)
            mPanelsLastParent = Value
        End Set
    End Property

    ''' <summary>
    ''' Row, column, name and number are plain stored values required by iDraderexControl, and
    ''' nothing here validates them.
    ''' </summary>
    Private mColumn As Integer
    Public Property draderexColumn() As Integer Implements iDraderexControl.draderexColumn
        Get
            Return mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Private mName As String
    Public Property draderexName() As String Implements iDraderexControl.draderexName
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Private mNumber As Integer
    Public Property draderexNumber() As Integer Implements iDraderexControl.draderexNumber
        Get
            Return mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a Rectangle field so the move and resize handlers can set X, Y, Width and Height in
    ''' place; going through the property would change only a returned copy.
    ''' </summary>
    Private mOriginalDimensions As Drawing.Rectangle
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property draderexOriginalDimensions() As System.Drawing.Rectangle Implements iDraderexControl.draderexOriginalDimensions
        Get
            Return mOriginalDimensions
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    Private mRow As Integer
    Public Property draderexRow() As Integer Implements iDraderexControl.draderexRow
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    ''' <summary>
    ''' Auto-properties hidden from both the property grid and designer serialization, so they hold
    ''' only what code assigns at run time.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property FontInfo As Draderex.Utils.Common.FontInfo

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    <System.ComponentModel.Browsable(False)> _
    Public Property MessageLabel As draderexMessageLabel

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Turn on this style to allow NotifyMessage functioning.
        Me.SetStyle(ControlStyles.EnableNotifyMessage, True)
        ' Double buffering, with all painting done in WM_PAINT and the control painting itself,
        ' reduces flicker; ResizeRedraw repaints the whole panel on every size change.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)


    End Sub

    ''' <summary>
    ''' Only design-time moves update the recorded bounds. OnResize writes the same four fields, so
    ''' after either event they equal the panel's current bounds.
    ''' </summary>
    Protected Overrides Sub OnLocationChanged(e As EventArgs)
        MyBase.OnLocationChanged(e)
        Try
            If DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch E1 As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexPanel.OnLocationChanged", E1)
        End Try

    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Try
            If DesignMode Then
                mOriginalDimensions.X = Me.Left
                mOriginalDimensions.Y = Me.Top
                mOriginalDimensions.Width = Me.Width
                mOriginalDimensions.Height = Me.Height
            End If
        Catch E1 As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in draderexPanel.OnREsize", E1)
        End Try
    End Sub

    ''' <summary>
    ''' Adds nothing to the base behaviour.
    ''' </summary>
    Protected Overrides Sub DestroyHandle()

        MyBase.DestroyHandle()
    End Sub

End Class

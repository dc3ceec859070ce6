' A ToolStrip that shows the viewer's navigation, zoom and tool buttons and mirrors the viewer's
' state on them, marking the current page-scale or tool button Indeterminate and clearing its
' rivals. On construction, Initialize sets a square icon size, taken from a shared utility height
' or, when that is zero, from the primary screen. The zoom combo drives two paths: its validity
' enables or disables the plus and minus buttons, and its ZoomChanged is re-raised as this
' toolbar's own event.
Partial Public NotInheritable Class ViewerToolbar
  Inherits ToolStrip

  Private Const ZOOM_START_BUTTON_INDEX As Int32 = 8
  Private Const ZOOM_END_BUTTON_INDEX As Int32 = 17

  ''' <summary>
  ''' The numbering has gaps (1, 6, 8, 10, 13, 19), so values are not consecutive and cannot be
  ''' looped over as a range.
  ''' </summary>
  Public Enum ViewerToolStripButtonIndex
    FindButton = 0
    FirstPage = 2
    PreviousPage = 3
    NextPage = 4
    LastPage = 5
    ZoomMinus = 7
    ZoomPlus = 9
    FitInWindow = 11
    FitWidth = 12
    HandTool = 14
    ZoomInTool = 15
    ZoomOutTool = 16
    TextSelectTool = 17
    ColumnSelectTool = 18
    FullScreenToggle = 20
  End Enum

  Public Event ZoomChanged()

  Private mintZoomStartButtonIndex As Int32 = ZOOM_START_BUTTON_INDEX
  Private mintZoomEndButtonIndex As Int32 = ZOOM_END_BUTTON_INDEX

  ''' <summary>
  ''' Zoom percentages in descending order, from 800 down to 8.33.
  ''' </summary>
  Dim msngZoomValues() As Single = {800, 600, 400, 300, 200, 150, 125, 100, 87.5F, 75, 62.5F, 50, 37.5F, 25, 12.5F, 8.33F}
  Dim mblnPageScaleButtonChange As Boolean = False
  Dim mblnManualTextChange As Boolean = False

  Public Sub New()
    MyBase.New()

    Me.InitializeComponent()

    Me.Initialize()
  End Sub

  ''' <summary>
  ''' The combo is removed from Items, not just hidden. The Contains checks keep it from being added
  ''' twice or removed when absent, so repeated sets with the same value are harmless.
  ''' </summary>
  Public WriteOnly Property ZoomVisible() As Boolean
    Set(ByVal Value As Boolean)
      If Value Then
        If Not Me.Items.Contains(mcboZoom) Then
          Me.Items.Add(mcboZoom)
        End If
        mcboZoom.Visible = True
      Else
        If Me.Items.Contains(mcboZoom) Then
          Me.Items.Remove(mcboZoom)
        End If
        mcboZoom.Visible = False
      End If
    End Set
  End Property

  Private Sub Initialize()
    ' The hand tool starts as the selected tool, the same state SetTool(HandTool) produces.
    mtbbHandTool.CheckState = CheckState.Indeterminate

    Dim liIconSize As Integer = Draderex.Utils.cUtils.IconHeight

    ' Zero means no configured size, so the size falls back to 1.5% of the screen's shorter
    ' working-area side. For example, a 1920x1040 area gives 1040 * 0.015 = 15.6, which CType
    ' rounds to 16.
    If liIconSize = 0 Then
      Dim liShorterSide As Integer
      Dim rWorkingArea As Rectangle = Screen.PrimaryScreen.WorkingArea
      Dim sWorkingAreaSize As Size = rWorkingArea.Size

      If sWorkingAreaSize.Width > sWorkingAreaSize.Height Then
        liShorterSide = sWorkingAreaSize.Height
      Else
        liShorterSide = sWorkingAreaSize.Width
      End If

      liIconSize = CType(liShorterSide * 0.015, Integer)
    End If

    ' Width and height are the same value, so icons scale as squares.
    Me.ImageScalingSize = New Size(liIconSize, liIconSize)
  End Sub

  Public Sub SetPageScale(ByVal ps As Viewer.PageScaleType)
    Select Case ps
      ' FitInWindow marks the Fit In Window button, and FitWidth marks the Fit Width button.
      Case Viewer.PageScaleType.FitInWindow
        ' Indeterminate serves as the pressed look for the active mode; the other fit button is
        ' cleared so only one shows pressed.
        mtbbFitInWindow.CheckState = CheckState.Indeterminate
        mtbbFitWidth.CheckState = CheckState.Unchecked
      Case Viewer.PageScaleType.FitWidth
        mtbbFitInWindow.CheckState = CheckState.Unchecked
        mtbbFitWidth.CheckState = CheckState.Indeterminate
      ' A free zoom value matches neither fit mode, so both buttons are cleared.
      Case Viewer.PageScaleType.Zoom
        mtbbFitInWindow.CheckState = CheckState.Unchecked
        mtbbFitWidth.CheckState = CheckState.Unchecked
    End Select
  End Sub


  ''' <summary>
  ''' Each case leaves exactly one of the five tool buttons Indeterminate. A ToolType value not
  ''' listed leaves every state unchanged.
  ''' </summary>
  Public Sub SetTool(ByVal t As Viewer.ToolType)
    Select Case t
      Case Viewer.ToolType.HandTool
        mtbbHandTool.CheckState = CheckState.Indeterminate
        mtbbZoomInTool.CheckState = CheckState.Unchecked
        mtbbZoomOutTool.CheckState = CheckState.Unchecked
        mtbbTextSelectTool.CheckState = CheckState.Unchecked
        mtbbColumnSelectTool.CheckState = CheckState.Unchecked
      Case Viewer.ToolType.ZoomInTool
        mtbbHandTool.CheckState = CheckState.Unchecked
        mtbbZoomInTool.CheckState = CheckState.Indeterminate
        mtbbZoomOutTool.CheckState = CheckState.Unchecked
        mtbbTextSelectTool.CheckState = CheckState.Unchecked
        mtbbColumnSelectTool.CheckState = CheckState.Unchecked
      Case Viewer.ToolType.ZoomOutTool
        mtbbHandTool.CheckState = CheckState.Unchecked
        mtbbZoomInTool.CheckState = CheckState.Unchecked
        mtbbZoomOutTool.CheckState = CheckState.Indeterminate
        mtbbTextSelectTool.CheckState = CheckState.Unchecked
        mtbbColumnSelectTool.CheckState = CheckState.Unchecked
      Case Viewer.ToolType.TextSelectTool
        mtbbHandTool.CheckState = CheckState.Unchecked
        mtbbZoomInTool.CheckState = CheckState.Unchecked
        mtbbZoomOutTool.CheckState = CheckState.Unchecked
        mtbbTextSelectTool.CheckState = CheckState.Indeterminate
        mtbbColumnSelectTool.CheckState = CheckState.Unchecked
      Case Viewer.ToolType.ColumnSelectTool
        mtbbHandTool.CheckState = CheckState.Unchecked
        mtbbZoomInTool.CheckState = CheckState.Unchecked
        mtbbZoomOutTool.CheckState = CheckState.Unchecked
        mtbbTextSelectTool.CheckState = CheckState.Unchecked
        mtbbColumnSelectTool.CheckState = CheckState.Indeterminate
    End Select
  End Sub

  Protected Overrides Sub OnMove(ByVal e As EventArgs)
    MyBase.OnMove(e)
  End Sub

  Private Sub mcboZoom_ZoomValid(ByVal blnValid As Boolean) Handles mcboZoom.ZoomValid
    Try
      ' Plus and minus are only usable while the combo holds a valid zoom.
      If blnValid Then
        mtbbZoomPlus.Enabled = True
        mtbbZoomMinus.Enabled = True
      Else
        mtbbZoomPlus.Enabled = False
        mtbbZoomMinus.Enabled = False
      End If
    Catch ex As Exception
      Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ViewerToolbar.mcboZoom_ZoomValid.", ex)
    End Try
  End Sub

  Private Sub mcboZoom_ZoomChanged() Handles mcboZoom.ZoomChanged
    Try
      ' Forwarded so callers subscribe to the toolbar rather than to its private combo.
      RaiseEvent ZoomChanged()
    Catch ex As Exception
      Draderex.Utils.GarreFenDlg.ShowError("An error has occurred in ViewerToolbar.mcboZoom_ZoomChanged.", ex)
    End Try
  End Sub
End Class

' Resizes a form's panel and the child controls on it to fit the form's current client area, in
' two modes. The non-legacy mode stretches the panel to the client area less a margin. It scales
' each control from its original design bounds and picks the FontInfo whose message label font
' size is nearest a scaled startup size. The legacy mode takes the first FontInfoList entry whose
' fixed panel size fits, centres a panel of that size, and rescales controls by that entry's own
' change factors only when the chosen FontInfo changes. Both modes turn auto-scroll on for a
' truncation height and off for -1, and they report exceptions through GarreFenDlg.ShowError
' instead of rethrowing.
Imports Draderex.Utils
Imports SoltaVel
Imports Draderex.Utils.Common
Imports System.Drawing
Imports DevExpress.Utils.Drawing


Public Class ScreenUtils
    Public Shared mLastFormSize As Rectangle
    ''' <summary>
    ''' intVal is RoundUp's working value, held as a field so that its error message can report the
    ''' value reached before the failure.
    ''' </summary>
    Dim intVal, newPanelWidth, newPanelHeight As Integer
    Dim CrntPanelHeight, CrntPanelWidth As Integer
    ''' <summary>
    ''' Zero until the first non-legacy resize, then fixed at the panel's font size times
    ''' cUtils.DpiScaleDownFactor; every later font choice scales from this baseline, not from the
    ''' current font.
    ''' </summary>
    Private FontSizeStartup As Single
    Private mLastLegacyFontSize As Single

    Private mTraceEnabled As Boolean
    Public Property TraceEnabled() As Boolean
        Get
            Return mTraceEnabled
        End Get
        Set(ByVal value As Boolean)
            mTraceEnabled = value
        End Set
    End Property

#Region "Resize Non-Legacy"
    ''' <summary>
    ''' TruncateToHeight of -1 makes the panel fill the client height with no scroll bar; any other
    ''' value becomes the panel height and turns on vertical scrolling.
    ''' </summary>
    Public Sub ScrnResizeNonLegacyFormPnl(ByVal frm As draderexFormBase, ByVal TruncateToHeight As Integer)
        'This sub should ONLY be called to resize non-legacy forms
        Dim PanelRect As Rectangle
        Dim FasterResize As Boolean
        Dim Fi As FontInfo
        Dim BufferMargin As Integer = 8 'buffer in pixles between the edge of the form and the controls
        Dim DoubleBufferMargin As Integer = BufferMargin * 2
        Dim pnl As draderexPanel = frm.PanelCtl
        If pnl Is Nothing Then
            Exit Sub
        End If
        Try
            If FontSizeStartup = 0 Then
                FontSizeStartup = pnl.Font.Size * cUtils.DpiScaleDownFactor
            End If
            PanelRect.X = BufferMargin
            PanelRect.Y = BufferMargin
            PanelRect.Width = frm.ClientSize.Width - DoubleBufferMargin
            ' Clamped at zero so a very narrow form cannot produce a negative width scale below.
            Dim PnlWidthWithoutScrollBar As Integer = PanelRect.Width - SystemInformation.VerticalScrollBarWidth
            If PnlWidthWithoutScrollBar < 0 Then PnlWidthWithoutScrollBar = 0

            ' Used as the panel height when not truncated, and in every case as the basis of the
            ' height scale, so a truncated panel still lays its controls out for the full client
            ' height.
            Dim PnlHeightWithoutScrollBar As Integer = frm.ClientRectangle.Height - DoubleBufferMargin


            If TruncateToHeight = -1 Then
                If pnl.AutoScroll Then
                    pnl.AutoScroll = False
                    pnl.VerticalScroll.Enabled = False
                    ' FasterResize records that the scroll mode has just flipped in either
                    ' direction.
                    FasterResize = True
                End If
                PanelRect.Height = PnlHeightWithoutScrollBar
            Else
                If Not pnl.AutoScroll Then
                    'Make the scrollbar active
                    pnl.VerticalScroll.Enabled = True
                    pnl.AutoScrollMargin = New Size(0, DoubleBufferMargin)
                    pnl.AutoScroll = True
                    FasterResize = True
                End If
                PanelRect.Height = TruncateToHeight
            End If

            ' Everything up to the caret refresh is skipped when the panel already has the target
            ' bounds.
            If Not (PanelRect.Left = pnl.Left AndAlso PanelRect.Top = pnl.Top AndAlso PanelRect.Width = pnl.Width AndAlso PanelRect.Height = pnl.Height) Then

                pnl.Bounds = PanelRect

                ' Exits right after moving the panel when the scroll mode just flipped or the
                ' panel has no children; only otherwise are controls rescaled and refonted, and
                ' this early exit also skips the caret refresh.
                If Not (Not FasterResize AndAlso pnl.Controls.Count <> 0) Then
                    Exit Sub
                End If

                frm.SuspendLayout()
                pnl.SuspendLayout()
                ' Ratios are taken against the panel's original design size. For example, a
                ' 1200x700 client with a 17-pixel scroll bar gives 1167/800 = 1.459 for an 800x600
                ' design and 684/600 = 1.14.
                Dim WdthPct As Double = CDbl(PnlWidthWithoutScrollBar) / CDbl(pnl.draderexOriginalDimensions.Width)
                Dim HghtPct As Double = CDbl(PnlHeightWithoutScrollBar) / CDbl(pnl.draderexOriginalDimensions.Height)
                Dim PctToUse As Single
                ' The smaller ratio is used so text fits in both directions, and the 0.95 leaves
                ' headroom; in the example above, 1.14 becomes 1.083. Positions below still use
                ' the separate width and height ratios, so layout can stretch unevenly while fonts
                ' scale evenly.
                If HghtPct < WdthPct Then PctToUse = HghtPct Else PctToUse = WdthPct
                PctToUse = CSng(PctToUse * 0.95)

                Dim BestFontInfo As FontInfo
                Dim NewFontSize As Single = FontSizeStartup * PctToUse

                ' Large starting value so the first entry always wins; the strict less-than keeps
                ' the earlier entry on ties. An empty FontInfoList leaves BestFontInfo as Nothing,
                ' and the next line then throws into the outer handler.
                Dim DifTrack As Single = 999999

                ' Find the best font for the current screen size
                For Each fi In Common.FontInfoList
                    Dim DifSize = Math.Abs(fi.MsgLabelFont.Size - NewFontSize)
                    If DifSize < DifTrack Then
                        DifTrack = DifSize
                        BestFontInfo = fi
                    End If
                Next
                NewFontSize = BestFontInfo.MsgLabelFont.Size

                Dim bResetFonts As Boolean = False
                ' Compared by reference, so fonts are reassigned only when a different FontInfo
                ' entry is chosen.
                If Not pnl.FontInfo Is BestFontInfo Then
                    bResetFonts = True
                    pnl.FontInfo = BestFontInfo
                End If

                ' Controls are copied to an array so the loop works on a fixed list rather than
                ' the live ControlCollection while bounds and fonts change.
                Dim ctlcoll(pnl.Controls.Count - 1) As Control
                Dim i As Integer = 0
                For Each Ctrl As Control In pnl.Controls
                    ctlcoll(i) = Ctrl
                    i += 1
                Next

                For i = 0 To UBound(ctlcoll)
                    Dim c As Control = ctlcoll(i)
                    ' Children that do not implement iDraderexControl keep their bounds and fonts.
                    If TypeOf c Is iDraderexControl Then
                        Dim draderexCtl = DirectCast(c, iDraderexControl)
                        Try
                            ' DRADEREXChoice gets its standard font on every rescale, even when
                            ' bResetFonts is False.
                            If TypeOf draderexCtl Is DRADEREXChoice Then
                                Dim radCk As DRADEREXChoice = draderexCtl
                                radCk.FormsStandardFont = BestFontInfo.RegFontNL
                            End If

                            ' if a textbox does not have a border, move it down a little
                            ' to more closely align the text with the other controls
                            Dim nudgeDown As Integer = If(TypeOf c Is draderexTextBox AndAlso DirectCast(c, draderexTextBox).BorderRemovedAtRuntime, 3, 0)

                            ' Scaling always starts from the original dimensions, so repeated
                            ' resizes do not compound rounding. The nudge is added before scaling:
                            ' with a 1.14 height ratio, the 3 pixels become about 3.4. Any failure
                            ' here is swallowed so the remaining controls are still processed.
                            c.SetBounds(CInt(draderexCtl.draderexOriginalDimensions.Left * WdthPct),
                                        CInt((draderexCtl.draderexOriginalDimensions.Top + nudgeDown) * HghtPct), _
                                        CInt(draderexCtl.draderexOriginalDimensions.Width * WdthPct), _
                                        CInt(draderexCtl.draderexOriginalDimensions.Height * HghtPct))
                        Catch ex As Exception
                        End Try

                        If bResetFonts Then
                            ' Select Case True takes the first matching case. A grid therefore
                            ' stops at its own empty case and keeps its font, and the types in the
                            ' following list also keep their fonts.
                            Select Case True
                                Case TypeOf c Is draderexTextBox
                                    If DirectCast(c, draderexTextBox).draderexLargerFont Then
                                        SetNonLegacyFontLarger(c, BestFontInfo)
                                    Else
                                        SetNonLegacyFont(c, BestFontInfo)
                                    End If
                                Case TypeOf c Is draderexLabel
                                    If DirectCast(c, draderexLabel).draderexLargerFont Then
                                        SetNonLegacyFontLarger(c, BestFontInfo)
                                    Else
                                        SetNonLegacyFont(c, BestFontInfo)
                                    End If
                                Case TypeOf c Is draderexButton
                                    If DirectCast(c, draderexButton).draderexLargerFont Then
                                        ' Buttons keep only boldness; any other style maps to the
                                        ' plain function-key font.
                                        If c.Font.Style = FontStyle.Bold Then
                                            c.Font = BestFontInfo.FunkKeysBoldFontLrgr
                                        Else
                                            c.Font = BestFontInfo.FunkKeysFontLrgr
                                        End If
                                    Else
                                        If c.Font.Style = FontStyle.Bold Then
                                            c.Font = BestFontInfo.FunkKeysBoldFont
                                        Else
                                            c.Font = BestFontInfo.FunkKeysFont
                                        End If
                                    End If
                                Case TypeOf c Is draderexMessageLabel
                                    c.Font = BestFontInfo.MsgLabelFont
                                Case TypeOf c Is draderexGrid
                                Case TypeOf c Is draderexLine OrElse TypeOf c Is amsBox OrElse TypeOf c Is AMSImage OrElse TypeOf c Is AMSImageAcquisition OrElse TypeOf c Is draderexProgressBar OrElse TypeOf c Is DRADEREXChart OrElse TypeOf c Is lanviLio OrElse TypeOf c Is DRADEREXChoice OrElse TypeOf c Is draderexGrid
                                Case Else
                                    SetNonLegacyFont(c, BestFontInfo)
                            End Select
                        End If
                    End If
                Next

                pnl.ResumeLayout()
                frm.ResumeLayout()
            End If

            ' Runs even when the panel bounds did not change, so a visible, enabled text box
            ' redraws its caret after any resize call.
            If TypeOf frm.ActiveControl Is draderexTextBox Then
                If frm.ActiveControl.Visible And frm.ActiveControl.Enabled Then
                    DirectCast(frm.ActiveControl, draderexTextBox).UpdateCaret()
                End If
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred resizing a non-legacy screen.", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Maps the control's current style to the matching non-legacy font. Bold + Underline is the
    ''' combined flag value 5; italic combinations, strikeout and any other mix fall back to the
    ''' regular font.
    ''' </summary>
    Private Sub SetNonLegacyFont(ByVal Ctl As Control, ByVal Fi As FontInfo)
        Select Case Ctl.Font.Style
            Case FontStyle.Regular
                Ctl.Font = Fi.RegFontNL
            Case FontStyle.Bold
                Ctl.Font = Fi.BoldFontNL
            Case FontStyle.Underline
                Ctl.Font = Fi.UnderlineFontNL
            Case FontStyle.Bold + FontStyle.Underline
                Ctl.Font = Fi.BoldUnderlineFontNL
            Case FontStyle.Italic
                Ctl.Font = Fi.ItalicFontNL
            Case Else
                Ctl.Font = Fi.RegFontNL
        End Select
    End Sub
    ''' <summary>
    ''' Same mapping as SetNonLegacyFont, but drawing from the larger font set used by controls
    ''' flagged with draderexLargerFont.
    ''' </summary>
    Private Sub SetNonLegacyFontLarger(ByVal Ctl As Control, ByVal Fi As FontInfo)
        Select Case Ctl.Font.Style
            Case FontStyle.Regular
                Ctl.Font = Fi.RegFontNlLrgr
            Case FontStyle.Bold
                Ctl.Font = Fi.BoldFontNlLrgr
            Case FontStyle.Underline
                Ctl.Font = Fi.UnderlineFontNlLrgr
            Case FontStyle.Bold + FontStyle.Underline
                Ctl.Font = Fi.BoldUnderlineFontNlLrgr
            Case FontStyle.Italic
                Ctl.Font = Fi.ItalicFontNlLrgr
            Case Else
                Ctl.Font = Fi.RegFontNlLrgr
        End Select
    End Sub
#End Region

#Region "Resize Legacy"
    ''' <summary>
    ''' Unlike the non-legacy path, the panel size is fixed by the chosen FontInfo and centred in
    ''' the client area rather than stretched to it.
    ''' </summary>
    Public Sub ScreenResizeLegacyFormPnl(ByVal Frm As draderexFormBase, ByVal TruncateToHeight As Integer)
        'This sub Should Only be called to resize legacy screens
        Dim PanelRect As Rectangle
        Dim ReplaceLegacyControls As Boolean
        Dim pnl As draderexPanel = Frm.PanelCtl
        If pnl Is Nothing Then
            Exit Sub
        End If
        Try
            ' The scroll bar width is removed from the width only; the full client height is
            ' passed.
            Dim PnlWidthWithoutScrollBar As Integer = Frm.ClientSize.Width - SystemInformation.VerticalScrollBarWidth

            Dim BestFontInfo = GetBestPanelSize(PnlWidthWithoutScrollBar, Frm.ClientSize.Height)
            ' GetBestPanelSize returns Nothing only for an empty list or after it has caught an
            ' error.
            If BestFontInfo Is Nothing Then Exit Sub  'this should never happen

            ' Legacy control bounds depend only on the FontInfo's factors, not on the form size,
            ' so controls are recomputed only when the chosen entry changes.
            If pnl.FontInfo Is Nothing OrElse (Not BestFontInfo Is pnl.FontInfo) Then
                ReplaceLegacyControls = True
            Else
                ReplaceLegacyControls = False
            End If

            pnl.FontInfo = BestFontInfo
            ' Centring example: a 1000x700 client with an 800x600 panel gives X = 100, Y = 50.
            ' CInt rounds halves to even, so 100.5 becomes 100, and the offsets go negative when
            ' even the returned entry is larger than the client.
            PanelRect.X = CInt((Frm.ClientSize.Width - BestFontInfo.PanelWidth) / 2)
            PanelRect.Y = CInt((Frm.ClientSize.Height - BestFontInfo.PanelHeight) / 2)
            PanelRect.Height = BestFontInfo.PanelHeight
            ' The scroll bar width is added back so the FontInfo's panel width stays fully usable
            ' beside the bar.
            PanelRect.Width = BestFontInfo.PanelWidth + SystemInformation.VerticalScrollBarWidth

            If TruncateToHeight = -1 Then
                If pnl.AutoScroll Then
                    pnl.AutoScroll = False 'make the scrollbar inactive
                    pnl.VerticalScroll.Enabled = False
                End If
            Else
                If Not pnl.AutoScroll Then
                    'Make the scrollbar active
                    pnl.VerticalScroll.Enabled = True
                    ' The bottom scroll margin is one legacy character cell high.
                    pnl.AutoScrollMargin = New Size(0, CInt(BestFontInfo.CharSizeL.Height))
                    pnl.AutoScroll = True
                End If
                PanelRect.Height = TruncateToHeight
            End If
            ' When the bounds are unchanged, nothing is laid out, even though pnl.FontInfo was
            ' already reassigned above.
            If PanelRect.Left = pnl.Left AndAlso PanelRect.Top = pnl.Top AndAlso PanelRect.Width = pnl.Width AndAlso PanelRect.Height = pnl.Height Then
                Exit Sub
            End If
            Frm.SuspendLayout()
            If ReplaceLegacyControls Then
                pnl.SuspendLayout()
                pnl.Bounds = PanelRect
                ResizeLegacyControls(pnl)
                pnl.ResumeLayout()
            Else
                pnl.Bounds = PanelRect
            End If
            Frm.ResumeLayout()
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in iMainInterface.ScreenUtils.ScreenResizeLegacy", ex)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Walks FontInfoList in order and returns the first entry whose panel fits both dimensions. If
    ''' none fits, it returns the last entry, and an empty list gives Nothing. It yields the largest
    ''' fitting panel only when the list runs from largest to smallest.
    ''' </summary>
    Public Shared Function GetBestPanelSize(ByVal CurrentClientSizeWidth As Integer, ByVal CurrentClientSizeHeight As Integer) As FontInfo
        'Determine what the largest font size is that will fit in the panel that fits properly in the current screen size
        Try
            Dim tFi As FontInfo
            For Each Fi In Common.FontInfoList
                tFi = Fi
                If Fi.PanelWidth <= CurrentClientSizeWidth AndAlso Fi.PanelHeight <= CurrentClientSizeHeight Then
                    Exit For
                End If
            Next

            Return tFi
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetBestFormSize.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads fonts and scale factors from pnl.FontInfo, which the caller must set first. The layout
    ''' suspension nests inside the caller's, and Finally resumes it even on error.
    ''' </summary>
    Private Sub ResizeLegacyControls(ByVal pnl As draderexPanel)
        Try
            pnl.SuspendLayout()
            Dim Fi As FontInfo = pnl.FontInfo
            Dim MsgLabelFont As Font = Fi.MsgLabelFont
            Dim RegFont As Font = Fi.RegFontL
            Dim UnderlineFont As Font = Fi.UnderlineFontL
            Dim BoldFont As Font = Fi.BoldFontL
            Dim FKeyFont As Font = Fi.FunkKeysFont
            Dim WdthPct As Double = Fi.ChangeFactorW
            Dim HghtPct As Double = Fi.ChangeFactorH
            Dim CharWdth As Integer = CInt(Fi.CharSizeL.Width)

            Dim ctlcoll(pnl.Controls.Count - 1) As Control
            Dim i As Integer = 0
            For Each Ctrl As Control In pnl.Controls
                ctlcoll(i) = Ctrl
                i += 1
            Next

            Dim ctl As Control
            Dim bResize As Boolean
            Dim NewCtlSize As Rectangle

            ' NewCtlSize is reused across iterations; each resized branch overwrites all four of
            ' its fields before use.
            For i = 0 To UBound(ctlcoll)
                ctl = ctlcoll(i)
                bResize = True
                Select Case True
                    Case TypeOf ctl Is draderexTextBox
                        Dim txt As draderexTextBox = ctl
                        ' Text box width comes from its character length, not its design width.
                        ' For example, a length of 10 with 9-pixel characters gives 90. The other
                        ' three edges scale up through RoundUp.
                        NewCtlSize.Width = txt.draderexLength * CharWdth
                        NewCtlSize.Y = RoundUp(txt.draderexOriginalDimensions.Top * HghtPct)
                        NewCtlSize.X = RoundUp(txt.draderexOriginalDimensions.Left * WdthPct)
                        NewCtlSize.Height = RoundUp(txt.draderexOriginalDimensions.Height * HghtPct)
                        ' Like "[U]" matches only the one-character string "U"; longer enhancement
                        ' strings get the regular font.
                        If Not txt.draderexEnhancement Is Nothing AndAlso txt.draderexEnhancement Like "[U]" Then
                            ctl.Font = UnderlineFont
                        Else
                            ctl.Font = RegFont
                        End If
                    Case TypeOf ctl Is draderexLabel
                        Dim buffCtl As iDraderexBufferControl = ctl
                        ' Matches only a single character from the set; multi-character
                        ' enhancement strings fall to the regular font.
                        If Not buffCtl.draderexEnhancement Is Nothing AndAlso buffCtl.draderexEnhancement Like "[DEFGLMNOU]" Then
                            ctl.Font = UnderlineFont
                        Else
                            ctl.Font = RegFont
                        End If
                        NewCtlSize = CalcNewRoundedSize(ctl, WdthPct, HghtPct)
                    Case TypeOf ctl Is draderexMessageLabel
                        ctl.Font = MsgLabelFont
                        NewCtlSize = CalcNewRoundedSize(ctl, WdthPct, HghtPct)
                        NewCtlSize.Width = NewCtlSize.Width + 1 '<- found this is needed to display every message completely with the current font
                    Case TypeOf ctl Is draderexButton
                        ctl.Font = FKeyFont
                        NewCtlSize = CalcNewRoundedSize(ctl, WdthPct, HghtPct)
                    Case TypeOf ctl Is amsCheckbox Or TypeOf ctl Is draderexDropDown Or TypeOf ctl Is draderexTabEx
                        ctl.Font = RegFont
                        NewCtlSize = CalcNewRoundedSize(ctl, WdthPct, HghtPct)
                    Case TypeOf ctl Is draderexLine Or TypeOf ctl Is amsBox Or TypeOf ctl Is AMSImage Or TypeOf ctl Is AMSImageAcquisition Or TypeOf ctl Is draderexProgressBar Or TypeOf ctl Is DRADEREXChart Or TypeOf ctl Is draderexWebBrowser Or TypeOf ctl Is lanviLio
                        NewCtlSize = CalcNewRoundedSize(ctl, WdthPct, HghtPct)
                    Case TypeOf ctl Is draderexGrid
                        NewCtlSize = CalcNewRoundedSize(ctl, WdthPct, HghtPct)
                    ' Unrecognised control types keep both their bounds and their fonts.
                    Case Else
                        bResize = False
                End Select
                If bResize Then
                    ctl.Bounds = NewCtlSize
                End If

            Next
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred resizing controls.", ex)
        Finally
            pnl.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' True if any character of Enh is in the set; the function result otherwise keeps its default
    ''' of False.
    ''' </summary>
    Private Function IsUnderlined(ByVal Enh As String) As Boolean
        For Each c As Char In Enh
            Select Case c
                Case "D"c, "E"c, "F"c, "G"c, "L"c, "M"c, "N"c, "O"c, "U"c
                    IsUnderlined = True
            End Select
        Next
    End Function

    ''' <summary>
    ''' Each edge is rounded up with Math.Ceiling, so no edge ends up smaller than its exact scaled
    ''' value; for example, a width of 101 at 1.25 gives 126.25, which becomes 127. After an error,
    ''' it returns an empty Rectangle.
    ''' </summary>
    Public Function CalcNewRoundedSize(ByVal draderexCtl As iDraderexControl, ByVal pctX As Double, ByVal pctY As Double) As Rectangle
        Try
            CalcNewRoundedSize.Width = Math.Ceiling(draderexCtl.draderexOriginalDimensions.Width * pctX)
            CalcNewRoundedSize.X = Math.Ceiling(draderexCtl.draderexOriginalDimensions.Left * pctX)
            CalcNewRoundedSize.Height = Math.Ceiling(draderexCtl.draderexOriginalDimensions.Height * pctY)
            CalcNewRoundedSize.Y = Math.Ceiling(draderexCtl.draderexOriginalDimensions.Top * pctY)
            Return CalcNewRoundedSize
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting the rounded new control size.", ex)
        End Try
    End Function
    ''' <summary>
    ''' CInt rounds to the nearest integer (halves to even), and the check then adds one if that
    ''' went down. So 12.3 gives 12 then 13, 12.7 gives 13, and 12.0 stays 12. An overflow is
    ''' reported and the function returns 0.
    ''' </summary>
    Public Function RoundUp(decVal As Double) As Integer
        Try
            intVal = CInt(decVal)
            If intVal < decVal Then
                intVal += 1
                Return intVal
            Else
                Return intVal
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting the rounded number. decVal='" & decVal & "', intVal='" & intVal & "'", ex)
        End Try
    End Function
End Class

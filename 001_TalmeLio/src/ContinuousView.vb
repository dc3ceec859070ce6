' Lays out report pages as one vertical column inside a viewer panel and handles keyboard,
' scrollbar and drag navigation over that column. LayoutPages gives every page the same scaled
' size and stacks the pages top to bottom. SetVirtualViewSize then derives the scrollable extent
' from the last page, so it relies on that layout having run first. The movement handlers work out
' a vertical offset, clamp it to the range 0 to virtual height minus panel height, and pass it to
' ScrollToVerticalPosition. That method updates the scrollbar, refreshes the page-in-view state
' and repaints the panel. The handlers catch their own exceptions and report them through
' GarreFenDlg.ShowError instead of passing them up.
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Windows.Forms
Imports Draderex.Utils

Friend NotInheritable Class ContinuousView
    Inherits ReportView

    Public Sub New(ByVal rvp As ReportViewPanel)
        MyBase.New(rvp)
    End Sub

    Public Sub New(ByVal rv As ReportView)
        MyBase.new(rv)
    End Sub

    ''' <summary>
    ''' Moves up by one panel height, stopping at the top. For example, with Value 300 and panel
    ''' height 500, 300-500 is below zero, so yMove is 300 and the view scrolls to 0.
    ''' </summary>
    Overrides Sub OnPageUpKey()
        Dim yMove As Integer
        Dim vsb As VScrollBar

        Try
            vsb = Me.mViewer.mVScrollBar
            If vsb.Value = 0 Then Exit Sub

            If (vsb.Value - Me.mrvp.Height >= 0) Then
                yMove = Me.mrvp.Height
            Else
                yMove = vsb.Value
            End If

            If yMove > 0 Then
                ScrollToVerticalPosition(vsb.Value - yMove)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.OnPageUpKey.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves down by one panel height, stopping at the maximum scroll of virtual height minus panel
    ''' height. For example, with virtual height 2000, panel 500 and Value 1200, 1700 is more than
    ''' 1500, so yMove is 300 and the view scrolls to 1500.
    ''' </summary>
    Overrides Sub OnPageDownKey()
        Dim yMove As Integer
        Dim vsb As VScrollBar

        Try
            vsb = Me.mViewer.mVScrollBar
            If vsb.Value + Me.mrvp.Height <= Me.mVirtualSize.Height - Me.mrvp.Height Then
                yMove = Me.mrvp.Height
            Else
                yMove = Me.mVirtualSize.Height - Me.mrvp.Height - vsb.Value
            End If

            If yMove > 0 Then
                ScrollToVerticalPosition(vsb.Value + yMove)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.OnPageDownKey.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves forward one page, with two cases. If one page plus its spacing fills the panel, it
    ''' goes to the next page. If several pages fit in the panel, it goes to the next page only
    ''' while that page can still be scrolled to the top.
    ''' </summary>
    Overrides Sub OnRightArrowKey()
        Dim yMove As Integer
        Dim intPageHeight As Integer
        Dim vsb As VScrollBar

        Try
            intPageHeight = Me.mPageLocations(0).Height
            yMove = 0
            vsb = Me.mViewer.mVScrollBar
            If vsb.Value < Me.mVirtualSize.Height - Me.mrvp.Height Then
                If intPageHeight + Viewer.OneHalfPageSpacingInPixels.Height * 2 >= Me.mrvp.Height Then
                    ' Acts only while the view is above the top of the last page, measured from
                    ' half a spacing above that page.
                    If vsb.Value < Me.mPageLocations(Me.mPageLocations.Length - 1).Y - Viewer.OneHalfPageSpacingInPixels.Height Then
                        ' mintCurrentViewablePage is compared with the page count and indexed with
                        ' -1, so it is treated as a 1-based page number here. On the last page,
                        ' the view aligns to that page's top instead.
                        If Me.mintCurrentViewablePage < Me.mPageLocations.Length Then
                            Me.GotoNextPage()
                        Else
                            yMove = Me.mPageLocations(Me.mintCurrentViewablePage - 1).Y - _
                                    Viewer.OneHalfPageSpacingInPixels.Height - vsb.Value
                        End If
                    End If
                Else
                    ' With a 1-based current page, this index picks the next page. If that page's
                    ' top edge is within the maximum scroll, the view jumps to it; otherwise it
                    ' scrolls to the bottom.
                    If Me.mPageLocations(Me.mintCurrentViewablePage).Y - Viewer.OneHalfPageSpacingInPixels.Height <= Me.mVirtualSize.Height - Me.mrvp.Height Then
                        Me.GotoNextPage()
                    Else
                        yMove = Me.mVirtualSize.Height - Me.mrvp.Height - vsb.Value
                    End If
                End If
            End If

            If yMove > 0 Then
                ScrollToVerticalPosition(vsb.Value + yMove)
            End If
            ' Recomputed in every case, because GotoNextPage or the scroll may have changed which
            ' page is current.
            ComputeCurrentViewablePage()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.OnRightArrowKey.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves up by the scrollbar's SmallChange, stopping at 0.
    ''' </summary>
    Overrides Sub OnUpArrowKey()
        Dim yMove As Integer
        Dim vsb As VScrollBar

        Try
            vsb = Me.mViewer.mVScrollBar
            If vsb.Value = 0 Then Exit Sub
            If vsb.Value - vsb.SmallChange >= 0 Then
                yMove = vsb.SmallChange
            Else
                yMove = vsb.Value
            End If
            If yMove > 0 Then
                ScrollToVerticalPosition(vsb.Value - yMove)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.OnUpArrowKey.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves down by SmallChange, stopping at the maximum scroll.
    ''' </summary>
    Overrides Sub OnDownArrowKey()
        Dim yMove As Integer
        Dim vsb As VScrollBar

        Try
            vsb = Me.mViewer.mVScrollBar
            If vsb.Value + vsb.SmallChange <= Me.mVirtualSize.Height - Me.mrvp.Height Then
                yMove = vsb.SmallChange
            Else
                yMove = Me.mVirtualSize.Height - Me.mrvp.Height - vsb.Value
            End If
            If yMove > 0 Then
                ScrollToVerticalPosition(vsb.Value + yMove)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.OnDownArrowKey.", ex)
        End Try

    End Sub


    ''' <summary>
    ''' Stacks the pages with half a spacing above and below each one, so neighbouring pages are one
    ''' full spacing apart. For example, with half spacing 10 and page height 800, page 0 has Y 10,
    ''' the next page starts at 820, and page 1 has Y 830.
    ''' </summary>
    Protected Overrides Sub LayoutPages()
        Dim intCurrentY, intXOffSet As Integer
        Dim spsScaledSizeInPixels As ScalablePaperSize = Nothing

        Try
            ' The scale must be set before mScalablePaperSize is read, because every page takes
            ' its size from it.
            Call SetPageScale()
            If Me.mScalablePaperSize Is Nothing Then Throw New System.Exception("ScalablePaperSize is null.")

            spsScaledSizeInPixels = Me.mScalablePaperSize
            intCurrentY = 0
            ' A page wider than the panel minus both side margins is pinned at the left margin.
            ' Otherwise it is centred: with panel 1000 and page 600, X is 200.
            If spsScaledSizeInPixels.ScaledSizeInPixels.Width > Me.mrvp.Width - (Viewer.OneHalfPageSpacingInPixels.Width * 2) Then
                intXOffSet = Viewer.OneHalfPageSpacingInPixels.Width
            Else
                intXOffSet = (Me.mrvp.Width - spsScaledSizeInPixels.ScaledSizeInPixels.Width) \ 2
            End If
            For i As Integer = 0 To Me.mPageLocations.Length - 1
                With Me.mPageLocations(i)
                    .X = intXOffSet
                    .Y = intCurrentY + Viewer.OneHalfPageSpacingInPixels.Height
                    .Width = spsScaledSizeInPixels.ScaledSizeInPixels.Width
                    .Height = spsScaledSizeInPixels.ScaledSizeInPixels.Height
                    intCurrentY = .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height
                End With
            Next

        Catch ex As Exception
            ' The paper size is included in the message only when it was obtained before the
            ' failure.
            If spsScaledSizeInPixels IsNot Nothing Then
                GarreFenDlg.ShowError("An error occurred in ContinuousView.LayoutPages. intXOffSet: " & intXOffSet.ToString & ", intCurrentY: " & intCurrentY.ToString & ", spsScaledSizeInPixels.Width: " & spsScaledSizeInPixels.ScaledSizeInPixels.Width.ToString & ", spsScaledSizeInPixels.Height: " & spsScaledSizeInPixels.ScaledSizeInPixels.Height.ToString, ex)
            Else
                GarreFenDlg.ShowError("An error occurred in ContinuousView.LayoutPages. intXOffSet: " & intXOffSet.ToString & ", intCurrentY: " & intCurrentY.ToString, ex)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Reads the last page's rectangle, so it must run after LayoutPages. The width is the page
    ''' plus both margins when the page overflows the panel, and the panel width otherwise. The
    ''' height is never less than the panel height, which leaves no vertical scroll range for short
    ''' content.
    ''' </summary>
    Protected Overrides Sub SetVirtualViewSize()
        Dim spsScaledSizeInPixels As ScalablePaperSize

        Try
            spsScaledSizeInPixels = Me.mScalablePaperSize
            With Me.mPageLocations(Me.mPageLocations.Length - 1)
                If spsScaledSizeInPixels.ScaledSizeInPixels.Width > Me.mrvp.Width - (Viewer.OneHalfPageSpacingInPixels.Width * 2) Then
                    Me.mVirtualSize.Width = (Viewer.OneHalfPageSpacingInPixels.Width * 2) + spsScaledSizeInPixels.ScaledSizeInPixels.Width
                Else
                    Me.mVirtualSize.Width = Me.mrvp.Width
                End If
                Me.mVirtualSize.Height = .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height
                If Me.mVirtualSize.Height < Me.mrvp.Height Then Me.mVirtualSize.Height = Me.mrvp.Height
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.SetVirtualViewSize.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns ReportView.mptNoChange when the found text is already visible. Otherwise it centres
    ''' the text vertically: with bottom 1200, height 40 and panel 500, the result is
    ''' 1200-20-250=930 before limits are applied.
    ''' </summary>
    Protected Overrides Function FindTextToScrollPosition(ByVal intPageNumber As Integer, ByVal rctFindTextLocation As System.Drawing.Rectangle) As System.Drawing.Point
        Dim intScrollPosX, intScrollPosY As Integer

        Try
            ' Maps the found rectangle into virtual view coordinates before the visibility test
            ' and the centring.
            Me.TranslateFindRectToVirtualViewRect(intPageNumber, rctFindTextLocation)
            If Me.VirtualFindRectContainedInView(rctFindTextLocation) Then Return ReportView.mptNoChange

            intScrollPosY = rctFindTextLocation.Bottom - (rctFindTextLocation.Height \ 2) - (Me.mrvp.Height \ 2)
            SetFindTextHorizontalScrollPosition(rctFindTextLocation, intScrollPosX)
            ' Clamps both coordinates, so centring near the start or end of the report never gives
            ' a position outside the scroll range.
            ApplyScrollLimitConstraints(intScrollPosX, intScrollPosY)

            Return New Point(intScrollPosX, intScrollPosY)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.FindTextToScrollPosition.", ex)
        End Try

    End Function


    ''' <summary>
    ''' intPageNumber is 1-based. The target is the page top minus half a spacing, so the gap above
    ''' the page stays visible. Near the end it is clamped: with virtual height 5000, panel 600 and
    ''' Y 4710, 5000-4700 is less than 600, so the result is 4400.
    ''' </summary>
    Protected Overrides Function PageToScrollPosition(ByVal intPageNumber As Integer) As System.Drawing.Point
        Dim intScrollPosY As Integer

        Try
            With Me.mPageLocations(intPageNumber - 1)
                If Me.mVirtualSize.Height - (.Y - Viewer.OneHalfPageSpacingInPixels.Height) < Me.mrvp.Height Then
                    intScrollPosY = Me.mVirtualSize.Height - Me.mrvp.Height
                Else
                    intScrollPosY = .Y - Viewer.OneHalfPageSpacingInPixels.Height
                End If
            End With

            ' The horizontal position is kept, except when the scrollbar is at or past Maximum, in
            ' which case it is pulled back by the panel width.
            If mViewer.mHScrollBar.Value >= mViewer.mHScrollBar.Maximum Then
                mViewer.mHScrollBar.Value = mViewer.mHScrollBar.Maximum - mrvp.Width
            End If

            Return New Point(mViewer.mHScrollBar.Value, intScrollPosY)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.PageToScrollPosition.", ex)
            Return New Point(0, 0)
        End Try

    End Function

    Overrides Function CanScroll() As Boolean
        Try
            ' Scrolling counts as possible when either scrollbar is enabled.
            If Me.mViewer.mHScrollBar.Enabled Or Me.mViewer.mVScrollBar.Enabled Then Return True
            Return False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.CanScroll.", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Positive deltas scroll down and are limited to the room left. With a maximum of 1500, Value
    ''' 1450 and delta 100, the adjustment is 50 and Value becomes 1500. Negative deltas stop at 0.
    ''' </summary>
    Overrides Sub DragScroll(ByVal intDeltaX As Integer, ByVal intDeltaY As Integer)
        Dim blnScrolled As Boolean = False
        Dim intAdjustment As Integer

        Try
            Me.DragScrollX(intDeltaX, blnScrolled)
            With Me.mViewer.mVScrollBar
                If intDeltaY > 0 And .Value < Me.mVirtualSize.Height - Me.mrvp.Height Then
                    intAdjustment = Me.mVirtualSize.Height - Me.mrvp.Height - .Value
                    If intDeltaY > intAdjustment Then intDeltaY = intAdjustment
                    .Value += intDeltaY
                    blnScrolled = True
                ElseIf intDeltaY < 0 And .Value > 0 Then
                    If .Value + intDeltaY >= 0 Then
                        .Value += intDeltaY
                    Else
                        .Value = 0
                    End If
                    blnScrolled = True
                End If
            End With

            ' Page state is recomputed and the panel repainted only when blnScrolled is True, so a
            ' drag that moves nothing leaves the view as it was.
            If blnScrolled Then
                ComputePagesInView()
                Me.ComputeCurrentViewablePage()
                Me.mrvp.Invalidate()
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.DragScroll.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sends scrollbar button and track clicks to the same handlers as the keys, so the clamping
    ''' rules stay in one place.
    ''' </summary>
    Overrides Sub OnVScroll(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Try
            Select Case e.Type
                Case ScrollEventType.EndScroll
                    ' A thumb drag applies its final position once more, then clears the tracking
                    ' flag. A ThumbPosition event does nothing, and an EndScroll with no tracking
                    ' changes nothing.
                    If Me.mblnThumbTracking Then
                        mblnThumbTracking = False
                        ProcessThumbChange(e)
                    End If
                Case ScrollEventType.First
                    GotoFirstPage()
                Case ScrollEventType.SmallDecrement
                    OnUpArrowKey()
                Case ScrollEventType.LargeDecrement
                    OnPageUpKey()
                Case ScrollEventType.SmallIncrement
                    OnDownArrowKey()
                Case ScrollEventType.LargeIncrement
                    OnPageDownKey()
                Case ScrollEventType.Last
                    GotoLastPage()
                Case ScrollEventType.ThumbPosition
                ' Each ThumbTrack event scrolls straight away, so the pages follow the thumb
                ' during the drag.
                Case ScrollEventType.ThumbTrack
                    mblnThumbTracking = True
                    ProcessThumbChange(e)
            End Select
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ContinuousView.OnVScroll.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the scrollbar's value back into e.NewValue, so the event reports the position that
    ''' was actually applied.
    ''' </summary>
    Private Sub ProcessThumbChange(ByVal e As System.Windows.Forms.ScrollEventArgs)
        ScrollToVerticalPosition(e.NewValue)
        e.NewValue = Me.mViewer.mVScrollBar.Value
    End Sub
    ''' <summary>
    ''' Shared final step for the key, track and thumb movements: set the scrollbar, recompute the
    ''' pages in view and the current page, then invalidate the panel so it repaints.
    ''' </summary>
    Private Sub ScrollToVerticalPosition(ByVal y As Integer)
        Me.mViewer.mVScrollBar.Value = y
        Me.ComputePagesInView()
        Me.ComputeCurrentViewablePage()
        Me.mrvp.Invalidate()
    End Sub
End Class

Imports Draderex.Utils

''' <summary>
''' Shows one page at a time in one of two modes, chosen by LayoutPages. If a page and its half
''' spacings fit the panel height, each page owns a slot one panel high and every scroll action
''' moves whole pages. Otherwise pages stack with spacing between them and scroll in steps that
''' stop at page margins.
''' </summary>
Friend Class SinglePageView


    Inherits ReportView

    ''' <summary>
    ''' Written only by LayoutPages, and False until layout runs, which means tall-page
    ''' behaviour.
    ''' </summary>
    Private mblnPageAndSpacingsFitVertically As Boolean
    ''' <summary>
    ''' Exists only while the scroll thumb is dragged in tall mode; Nothing otherwise.
    ''' </summary>
    Private mbtnVScroll As System.Windows.Forms.Button

    Public Sub New(ByVal rvp As ReportViewPanel)
        MyBase.New(rvp)
        mblnPageAndSpacingsFitVertically = False
    End Sub


    Public Sub New(ByVal rv As ReportView)
        MyBase.New(rv)
    End Sub

    Public Sub New()
    End Sub

    Public Overrides Sub OnPageUpKey()

        Try

            ' In this mode OnVScrollShortPage calls back into these key handlers. So here they
            ' must change page directly and never go through OnVScroll, or the two would call
            ' each other without end.
            If (mblnPageAndSpacingsFitVertically = True) Then
                Me.GotoPreviousPage()
                Return
            End If

            With mViewer.mVScrollBar
                ' The tall-page handlers work out the new Value from the current page location
                ' and overwrite NewValue. The value given here only seeds the args; it is not
                ' the target.
                Dim scrollEventArgs As New System.Windows.Forms.ScrollEventArgs( _
                         System.Windows.Forms.ScrollEventType.LargeDecrement, .Value - .LargeChange)
                Me.OnVScrollTallPage(scrollEventArgs)
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnPageUpKey.", ex)
        End Try

    End Sub

    Public Overrides Sub OnPageDownKey()

        Try

            If (mblnPageAndSpacingsFitVertically = True) Then
                Me.GotoNextPage()
                Return
            End If

            With mViewer.mVScrollBar
                Dim scrollEventArgs As New System.Windows.Forms.ScrollEventArgs( _
                         System.Windows.Forms.ScrollEventType.LargeIncrement, .Value + .LargeChange)
                Me.OnVScrollTallPage(scrollEventArgs)
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnPageDownKey.", ex)
        End Try

    End Sub

    Public Overrides Sub OnUpArrowKey()
        Try
            If (mblnPageAndSpacingsFitVertically = True) Then
                Me.GotoPreviousPage()
                Return
            End If

            With mViewer.mVScrollBar
                Dim scrollEventArgs As New System.Windows.Forms.ScrollEventArgs( _
                        System.Windows.Forms.ScrollEventType.SmallDecrement, .Value - .SmallChange)

                Me.OnVScrollTallPage(scrollEventArgs)
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnUpArrowKey.", ex)
        End Try
    End Sub

    Public Overrides Sub OnDownArrowKey()

        Try

            If (mblnPageAndSpacingsFitVertically = True) Then
                Me.GotoNextPage()
                Return
            End If

            With mViewer.mVScrollBar
                Dim scrollEventArgs As New System.Windows.Forms.ScrollEventArgs( _
                         System.Windows.Forms.ScrollEventType.SmallIncrement, .Value + .SmallChange)

                Me.OnVScrollTallPage(scrollEventArgs)
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnDownArrowKey.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets mblnPageAndSpacingsFitVertically, which the methods below read to choose
    ''' page-by-page or stepped scrolling.
    ''' </summary>
    Protected Overrides Sub LayoutPages()
        Try
            Dim intI As Integer
            Dim intStartYCoordinate As Integer
            Dim intXCoordinate As Integer
            Dim sps As ScalablePaperSize

            Me.SetPageScale()

            sps = mScalablePaperSize

            intStartYCoordinate = 0

            ' A page too wide for the panel sits one half spacing from the left and scrolls
            ' horizontally; otherwise it is centred. Example: panel 1000 and page 700 give X
            ' 150.
            If sps.ScaledSizeInPixels.Width > mrvp.Width - (Viewer.OneHalfPageSpacingInPixels.Width * 2) Then
                intXCoordinate = Viewer.OneHalfPageSpacingInPixels.Width
            Else
                intXCoordinate = (mrvp.Width - sps.ScaledSizeInPixels.Width) \ 2
            End If

            ' A page fits when it and a half spacing above and below fit the panel height.
            ' Example: with panel 800 and half spacing 10, pages up to 780 high fit.
            If sps.ScaledSizeInPixels.Height > mrvp.Height - (Viewer.OneHalfPageSpacingInPixels.Height * 2) Then
                mblnPageAndSpacingsFitVertically = False
            Else
                mblnPageAndSpacingsFitVertically = True
            End If

            For intI = 0 To mPageLocations.Length - 1
                With mPageLocations(intI)
                    .X = intXCoordinate
                    If (mblnPageAndSpacingsFitVertically = True) Then
                        ' In fit mode each page is centred in a slot exactly one panel high.
                        ' Example: with panel 800 and page 600, page 1 is at Y 100, page 2 at
                        ' 900, page 3 at 1700.
                        .Y = intStartYCoordinate + (mrvp.Height - sps.ScaledSizeInPixels.Height) \ 2
                    Else
                        .Y = intStartYCoordinate + Viewer.OneHalfPageSpacingInPixels.Height
                    End If

                    .Width = sps.ScaledSizeInPixels.Width
                    .Height = sps.ScaledSizeInPixels.Height
                    If (mblnPageAndSpacingsFitVertically = True) Then
                        intStartYCoordinate += mrvp.Height
                    Else
                        ' Pages stack with a full spacing between them: half below one page,
                        ' half above the next. Example: with half spacing 10 and page height
                        ' 1000, page 1 is at Y 10 and page 2 at 1030.
                        intStartYCoordinate = .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height
                    End If

                End With
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.LayoutPages.", ex)
        End Try
    End Sub

    Protected Overrides Sub SetVirtualViewSize()
        Try

            With mScalablePaperSize
                ' Used as the index of the last page. In the tall branch an empty
                ' mPageLocations gives index -1 and ends in the error dialog.
                Dim intPageCount As Integer = mPageLocations.Length - 1

                ' These width and height tests repeat those in LayoutPages and must stay
                ' identical, or the virtual size would not match the layout.
                If .ScaledSizeInPixels.Width > mrvp.Width - (Viewer.OneHalfPageSpacingInPixels.Width * 2) Then
                    mVirtualSize.Width = (Viewer.OneHalfPageSpacingInPixels.Width * 2) + .ScaledSizeInPixels.Width
                Else
                    mVirtualSize.Width = mrvp.Width
                End If

                If .ScaledSizeInPixels.Height > mrvp.Height - (Viewer.OneHalfPageSpacingInPixels.Height * 2) Then
                    ' The virtual height ends a half spacing below the last page, the same
                    ' margin LayoutPages leaves above the first.
                    mVirtualSize.Height = mPageLocations(intPageCount).Y + mPageLocations(intPageCount).Height + Viewer.OneHalfPageSpacingInPixels.Height
                Else
                    ' Matches the fit-mode stride of one panel height per page, so the last
                    ' slot ends exactly at the virtual bottom.
                    mVirtualSize.Height = mrvp.Height * mPageLocations.Length
                End If

            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.SetVirtualViewSize.", ex)
        End Try
    End Sub

    Protected Overrides Sub SetScrollBarsChangeValues()
        Try
            If (mblnPageAndSpacingsFitVertically = True) Then
                With mViewer.mVScrollBar
                    .LargeChange = mrvp.Height
                    ' With both changes equal to the panel height, an arrow click moves a
                    ' whole slot, which is one page.
                    .SmallChange = mrvp.Height
                End With

                With mViewer.mHScrollBar
                    .LargeChange = mrvp.Width
                    .SmallChange = (mPageLocations(0).Width + Viewer.PageSpacingInPixels.Width) \ 10
                End With
            Else
                With mViewer.mVScrollBar
                    .LargeChange = mrvp.Height
                    ' One tenth of a page plus its spacing. Example: page 1000 and spacing 20
                    ' give 102.
                    .SmallChange = (mPageLocations(0).Height + Viewer.PageSpacingInPixels.Height) \ 10
                End With

                With mViewer.mHScrollBar
                    .LargeChange = mrvp.Width
                    .SmallChange = (mPageLocations(0).Width + Viewer.PageSpacingInPixels.Width) \ 10
                End With
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.SetScrollBarsChangeValues.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' intPageNumber is 1-based. On an exception the dialog is shown and an empty Point is
    ''' returned.
    ''' </summary>
    Protected Overrides Function FindTextToScrollPosition(ByVal intPageNumber As Integer, _
        ByVal rctFindTextLocation As System.Drawing.Rectangle) As System.Drawing.Point
        Try

            If mblnPageAndSpacingsFitVertically = True Then
                ' In fit mode the whole page is in view, so a match on the page already shown
                ' needs no scroll.
                If mintCurrentViewablePage = intPageNumber Then
                    Return ReportView.mptNoChange
                End If

                Return PageToScrollPosition(intPageNumber)
            End If


            Dim intXScrollPos As Integer
            Dim intYScrollPos As Integer

            TranslateFindRectToVirtualViewRect(intPageNumber, rctFindTextLocation)

            If VirtualFindRectContainedInView(rctFindTextLocation) Then
                Return ReportView.mptNoChange
            End If

            ' This is the vertical centre of the match. If it lies within the first panel
            ' height of the page, the page top and its margin are shown; if within the last
            ' panel height, the bottom margin is shown; otherwise the match is centred.
            ' Example: with page Y 10, height 1000, half spacing 10 and panel 800, centre 500
            ' scrolls to 0 and centre 900 to 220.
            intYScrollPos = rctFindTextLocation.Bottom - (rctFindTextLocation.Height \ 2)
            With mPageLocations(intPageNumber - 1)
                If intYScrollPos < .Y - Viewer.OneHalfPageSpacingInPixels.Height + mrvp.Height Then
                    intYScrollPos = .Y - Viewer.OneHalfPageSpacingInPixels.Height
                ElseIf intYScrollPos >= .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height - mrvp.Height Then
                    intYScrollPos = .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height - mrvp.Height
                Else
                    intYScrollPos = intYScrollPos - (mrvp.Height \ 2)
                End If
            End With

            SetFindTextHorizontalScrollPosition(rctFindTextLocation, intXScrollPos)

            ApplyScrollLimitConstraints(intXScrollPos, intYScrollPos)
            Return New System.Drawing.Point(intXScrollPos, intYScrollPos)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.FindTextToScrollPosition.", ex)
        End Try
    End Function

    Protected Overrides Function PageToScrollPosition(ByVal intPageNumber As Integer) As System.Drawing.Point
        Try
            Dim intYScrollPos As Integer
            With mPageLocations(intPageNumber - 1)
                ' A tall page has its top margin put at the top of the view; a short page is
                ' centred. Example: panel 800 and a page of 600 at Y 900 give 800, the start
                ' of its slot.
                If .Height > mrvp.Height - (Viewer.OneHalfPageSpacingInPixels.Height * 2) Then
                    intYScrollPos = .Y - Viewer.OneHalfPageSpacingInPixels.Height
                Else
                    intYScrollPos = .Y - (mrvp.Height - .Height) \ 2
                End If
            End With

            ' A horizontal Value at Maximum is pulled back by one panel width. Otherwise X
            ' keeps the current horizontal position.
            If mViewer.mHScrollBar.Value >= mViewer.mHScrollBar.Maximum Then
                mViewer.mHScrollBar.Value = mViewer.mHScrollBar.Maximum - mrvp.Width
            End If

            Return New System.Drawing.Point(mViewer.mHScrollBar.Value, intYScrollPos)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.PageToScrollPosition.", ex)
        End Try
    End Function

    Public Overrides Function CanScroll() As Boolean
        Try
            ' In fit mode vertical movement goes page by page, so scrolling depends only on
            ' the horizontal bar being enabled. On an exception this returns False.
            If mblnPageAndSpacingsFitVertically Then
                If mViewer.mHScrollBar.Enabled Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.CanScroll.", ex)
        End Try
    End Function

    Public Overrides Sub DragScroll(ByVal intDeltaX As Integer, ByVal intDeltaY As Integer)
        Dim intChangeVScrollValue As Integer
        Dim blnScrolled As Boolean = False

        Try

            DragScrollX(intDeltaX, blnScrolled)

            With mViewer.mVScrollBar
                ' The test uses And, not AndAlso, so mPageLocations(mintCurrentViewablePage -
                ' 1) is read even on an upward drag; mintCurrentViewablePage must be a valid
                ' 1-based page. A downward drag stops when the current page's bottom margin
                ' reaches the bottom of the view. Example: page Y 1030, height 1000, half
                ' spacing 10 and panel 800 give a limit of 1240. At Value 1200, a delta of 100
                ' is cut to 40.
                If intDeltaY > 0 And .Value < mPageLocations(mintCurrentViewablePage - 1).Y + mPageLocations(mintCurrentViewablePage - 1).Height + Viewer.OneHalfPageSpacingInPixels.Height - mrvp.Height Then
                    intChangeVScrollValue = mPageLocations(mintCurrentViewablePage - 1).Y + mPageLocations(mintCurrentViewablePage - 1).Height + Viewer.OneHalfPageSpacingInPixels.Height - mrvp.Height - (.Value)
                    If intDeltaY > intChangeVScrollValue Then intDeltaY = intChangeVScrollValue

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

            ' The view is recomputed and redrawn only when a bar actually moved.
            If blnScrolled Then
                Me.ComputePagesInView()
                Me.ComputeCurrentViewablePage()
                mrvp.Invalidate()
                mrvp.Update()
            End If

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.DragScroll.", ex)
        End Try
    End Sub

    Public Overrides Sub OnVScroll(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Try
            If (mblnPageAndSpacingsFitVertically = True) Then
                Me.OnVScrollShortPage(e)
            Else
                Me.OnVScrollTallPage(e)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnVScroll.", ex)
        End Try
    End Sub

    Public Sub OnVScrollShortPage(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Try
            '
            'Scroll Event Types
            'EndScroll          The scroll box has stopped moving
            'First              The scroll box is moved to the Minimum position.
            '                   Scroll arrow at the top (first scroll arrow) is clicked.
            'LargeDecrement     The scroll box is moved a large distance toward the top.
            'LargeIncrement     The scroll box is moved a large distance toward the bottom.
            'Last               The scroll box is moved to the Maximum position.
            'SmallDecrement     The scroll box is moved a small distance toward the top..
            'SmallIncrement     The scroll box is moved a small distance toward the bottom.
            'ThumbPosition      The scroll box is moved to a position specified in the NewValue() property.
            'ThumbTrack         The scroll box is currently being moved by the end user.
            '

            Select Case e.Type
                Case System.Windows.Forms.ScrollEventType.EndScroll
                    ' Only an EndScroll that closes a thumb drag is handled. EndScroll after
                    ' an arrow or page click does nothing.
                    If mblnThumbTracking = True Then
                        mblnThumbTracking = False
                        ProcessThumbChangePageAndSpacingsFitVertically(e)
                    End If
                Case System.Windows.Forms.ScrollEventType.First
                    Me.GotoFirstPage()
                Case System.Windows.Forms.ScrollEventType.LargeDecrement
                    Me.OnPageUpKey()
                Case System.Windows.Forms.ScrollEventType.SmallDecrement
                    Me.OnUpArrowKey()
                Case System.Windows.Forms.ScrollEventType.SmallIncrement
                    Me.OnDownArrowKey()
                Case System.Windows.Forms.ScrollEventType.LargeIncrement
                    Me.OnPageDownKey()
                Case System.Windows.Forms.ScrollEventType.Last
                    Me.GotoLastPage()
                Case System.Windows.Forms.ScrollEventType.ThumbPosition
                    'Do nothing
                Case System.Windows.Forms.ScrollEventType.ThumbTrack
                    mblnThumbTracking = True
                    ' Each track event may change the page at once, not only on release.
                    ProcessThumbChangePageAndSpacingsFitVertically(e)
            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnVScrollShortPage.", ex)
        End Try
    End Sub

    Private Sub ProcessThumbChangePageAndSpacingsFitVertically(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim intNewPage As Integer

        With mViewer.mVScrollBar

            ' Each page owns one panel-high band of the virtual height, so the band index
            ' gives the page. Example: panel 800 and NewValue 1700 give page 3.
            intNewPage = (e.NewValue \ mrvp.Height) + 1

            If intNewPage <> mintCurrentViewablePage Then
                Me.OnPageNumberChange(intNewPage)
                ' NewValue is replaced by the bar's current Value, so the thumb ends where the
                ' page change left it, not where it was dragged.
                e.NewValue = .Value
            End If

        End With
    End Sub


    Public Sub OnVScrollTallPage(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Try
            '
            'Scroll Event Types
            'EndScroll          The scroll box has stopped moving
            'First              The scroll box is moved to the Minimum position.
            '                   Scroll arrow at the top (first scroll arrow) is clicked.
            'LargeDecrement     The scroll box is moved a large distance toward the top.
            'LargeIncrement     The scroll box is moved a large distance toward the bottom.
            'Last               The scroll box is moved to the Maximum position.
            'SmallDecrement     The scroll box is moved a small distance toward the top..
            'SmallIncrement     The scroll box is moved a small distance toward the bottom.
            'ThumbPosition      The scroll box is moved to a position specified in the NewValue() property.
            'ThumbTrack         The scroll box is currently being moved by the end user.
            '

            Select Case e.Type

                Case System.Windows.Forms.ScrollEventType.EndScroll
                    If mblnThumbTracking = True Then
                        mblnThumbTracking = False
                        If (Not mbtnVScroll Is Nothing) Then
                            ComputePagesInView()
                            ComputeCurrentViewablePage()

                            With mbtnVScroll
                                .Text = Convert.ToString(Me.mintCurrentViewablePage) & " of " _
                                       & Convert.ToString(mViewer.Report.TotalPages)
                                .Invalidate()
                                .Update()
                            End With
                            OnPageNumberChange(Me.mintCurrentViewablePage)

                            ' Disposed and cleared so the next drag builds a fresh indicator.
                            Dim fntVScroll As System.Drawing.Font = mbtnVScroll.Font
                            mbtnVScroll.Dispose()
                            fntVScroll.Dispose()
                            mbtnVScroll = Nothing
                        End If

                        ' The scroll bar keeps the Value reached by the drag.
                        e.NewValue = mViewer.mVScrollBar.Value
                    End If
                Case System.Windows.Forms.ScrollEventType.First
                    Me.GotoFirstPage()
                Case System.Windows.Forms.ScrollEventType.LargeDecrement
                    OnLargeDecrement(e)
                Case System.Windows.Forms.ScrollEventType.SmallDecrement
                    OnSmallDecrement(e)
                Case System.Windows.Forms.ScrollEventType.SmallIncrement
                    OnSmallIncrement(e)
                Case System.Windows.Forms.ScrollEventType.LargeIncrement
                    OnLargeIncrement(e)
                Case System.Windows.Forms.ScrollEventType.Last
                    Me.GotoLastPage()
                Case System.Windows.Forms.ScrollEventType.ThumbPosition
                    'Do nothing
                Case System.Windows.Forms.ScrollEventType.ThumbTrack
                    mblnThumbTracking = True
                    ' The "N of M" indicator is built on the first track event of a drag and
                    ' reused until EndScroll. Its height is the page text box's plus a
                    ' quarter, and its width that box's plus a half. Example: a 60 by 20 box
                    ' gives 90 by 25. It sits 10 pixels from the right edge, centred
                    ' vertically.
                    If mbtnVScroll Is Nothing Then
                        mbtnVScroll = New System.Windows.Forms.Button
                        With mbtnVScroll
                            .Parent = mrvp
                            .Height = mViewer.mtxtPageOfPages.Height + (mViewer.mtxtPageOfPages.Height \ 4)
                            .Width = mViewer.mtxtPageOfPages.Width + (mViewer.mtxtPageOfPages.Width \ 2)
                            .Left = mrvp.Width - mbtnVScroll.Width - 10
                            .Top = mrvp.Height \ 2 - mbtnVScroll.Height \ 2
                            .Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Bold)
                            .BackColor = mrvp.BackColor
                            .FlatStyle = System.Windows.Forms.FlatStyle.Standard
                            .Text = Convert.ToString(Me.mintCurrentViewablePage) & " of " _
                                   & Convert.ToString(mViewer.Report.TotalPages)
                            .Show()
                            .BringToFront()
                        End With
                    Else
                        ComputePagesInView()
                        ComputeCurrentViewablePage()

                        With mbtnVScroll
                            .Text = Convert.ToString(Me.mintCurrentViewablePage) & " of " _
                                   & Convert.ToString(mViewer.Report.TotalPages)
                            .Invalidate()
                            .Update()
                        End With
                    End If
            End Select

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnVScrollTallPage.", ex)
        End Try
    End Sub

    Private Sub OnSmallIncrement(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim intMarginEdgeY As Integer

        Try

            With mPageLocations(mintCurrentViewablePage - 1)
                intMarginEdgeY = .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height

                ' intMarginEdgeY is the bottom of the current page's lower margin. Once that is in
                ' view, the step moves to the next page instead.
                If intMarginEdgeY <= mViewer.mVScrollBar.Value + mrvp.Height Then
                    Me.GotoNextPage()
                Else
                    ' Example: with Value 400, panel 800, margin bottom 1240 and SmallChange
                    ' 102, the 40 pixels left are less than a step, so Value becomes 440.
                    If intMarginEdgeY - (mViewer.mVScrollBar.Value + mrvp.Height) < _
                        mViewer.mVScrollBar.SmallChange Then
                        'Move the scroll position so that margin of spacing at
                        'the bottom of the page is exposed. Do not expose any
                        'other spacing.

                        mViewer.mVScrollBar.Value = intMarginEdgeY - mrvp.Height
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                    Else
                        mViewer.mVScrollBar.Value += mViewer.mVScrollBar.SmallChange
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                    End If
                End If
            End With

            ' Writing the chosen Value back into NewValue keeps the scroll bar where this
            ' method put it. Windows Forms applies NewValue after the Scroll event, which
            ' would otherwise undo the snap to the margin. For args built by the key handlers,
            ' this assignment has no further effect.
            e.NewValue = mViewer.mVScrollBar.Value

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnSmallIncrement.", ex)
        End Try
    End Sub

    Private Sub OnSmallDecrement(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim intMarginEdgeY As Integer

        Dim intYOffsetFromView As Integer

        Try

            With mPageLocations(mintCurrentViewablePage - 1)
                intMarginEdgeY = .Y - Viewer.OneHalfPageSpacingInPixels.Height

                ' This is the distance from the view top to the page top. At least a half
                ' spacing means the top margin is fully shown.
                intYOffsetFromView = .Y - mViewer.mVScrollBar.Value

                'If the top margin of the current page is not exposed, expose it.
                'If the top margin of the current page is exposed, we need to
                'see if we need to go to the previous page.
                If intYOffsetFromView >= Viewer.OneHalfPageSpacingInPixels.Height Then
                    'Top margin of current page is exposed. Go ahead and set an 
                    'appropriate value for mViewer.mVScrollBar.Value.

                    If mintCurrentViewablePage > 1 Then
                        ' Puts the previous page's bottom, with its margin, at the bottom of
                        ' the view. Example: with previous page Y 10, height 1000, panel 800
                        ' and half spacing 10, Value is 220, the view spans 220 to 1020 and
                        ' the page ends at 1010. On page 1 nothing moves.
                        mViewer.mVScrollBar.Value = mPageLocations(mintCurrentViewablePage - 2).Y + _
                            mPageLocations(mintCurrentViewablePage - 2).Height - _
                            (mrvp.Height - Viewer.OneHalfPageSpacingInPixels.Height)

                        ' The page is stepped back before recomputing, and mViewer.PageNumber
                        ' is set from the recomputed value.
                        Me.mintCurrentViewablePage -= 1
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                        mViewer.PageNumber = mintCurrentViewablePage
                    End If
                Else
                    If mViewer.mVScrollBar.Value - intMarginEdgeY < mViewer.mVScrollBar.SmallChange Then
                        'Move the scroll position so that the margin at the top of 
                        'the current page is exposed. Do not expose any other spacing.
                        mViewer.mVScrollBar.Value = intMarginEdgeY
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                    Else
                        mViewer.mVScrollBar.Value -= mViewer.mVScrollBar.SmallChange
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                    End If
                End If

            End With

            e.NewValue = mViewer.mVScrollBar.Value

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnSmallDecrement.", ex)
        End Try
    End Sub

    Private Sub OnLargeIncrement(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim intMarginEdgeY As Integer

        Try
            With mPageLocations(mintCurrentViewablePage - 1)
                ' Same bottom-margin test as OnSmallIncrement, but the step is a full panel
                ' height.
                intMarginEdgeY = .Y + .Height + Viewer.OneHalfPageSpacingInPixels.Height

                If intMarginEdgeY <= mViewer.mVScrollBar.Value + mrvp.Height Then
                    Me.GotoNextPage()
                Else
                    'Want to move the scroll position down by the height of 
                    'the control. If we can do that without overshooting the
                    'end of the document by hiding the margin of spacing at the 
                    'bottom of the document, then do it. If we would overshoot 
                    'the end of the document, move the scroll position so that 
                    'bottom of the document is exposed.
                    If intMarginEdgeY - (mViewer.mVScrollBar.Value + mrvp.Height) < _
                        mrvp.Height Then
                        'Move the scroll position so that the margin of spacing
                        'at the bottom of the page is exposed. Do not expose any
                        'other spacing.

                        mViewer.mVScrollBar.Value = intMarginEdgeY - mrvp.Height
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                    Else
                        mViewer.mVScrollBar.Value += mrvp.Height
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()

                        '---------------------------------------------------
                        'The invalidate method behaves inconsistently.
                        'Sometimes the control's area gets redrawn, and 
                        'sometimes it does not. It appears that the 'Invalidate' 
                        'method will only mark the client rectangle invalid if 
                        'the control's client rectangle has other invalid regions. 
                        'If so, then the invalid regions in the control are 
                        'coalesced, and the client rectangle is marked as invalid.
                        'This saves the Paint event handler from drawing twice.
                        'Also, if the Update method is called immediately after 
                        'calling the Invalidate method, the only way the update 
                        'could work is if the previous Invalidate method worked, 
                        'regardless of whether or not the control has other 
                        'invalid regions. So what is the problem? If there are 
                        'no other invalid regions, then the 'Invalidate' method 
                        'doesn't appear to work. Issuing the Update method 
                        'immediately after the invalidate attempts to force the
                        'Paint event handler to fire immediately. This results 
                        'in the screen being updated nearly immediately, but in 
                        'one cycle, attempting to redraw the screen presumably
                        'gets interrupted by the evaluation of the end test, 
                        'so the screen gets redrawn twice. I think it nearly 
                        'always gets redrawn.
                        '---------------------------------------------------
                        mrvp.Invalidate()
                        mrvp.Update()
                    End If
                End If
            End With

            e.NewValue = mViewer.mVScrollBar.Value

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnLargeIncrement.", ex)
        End Try
    End Sub

    Private Sub OnLargeDecrement(ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim intMarginEdgeY As Integer
        Dim intYOffsetFromView As Integer

        Try

            With mPageLocations(mintCurrentViewablePage - 1)
                intMarginEdgeY = .Y - Viewer.OneHalfPageSpacingInPixels.Height

                intYOffsetFromView = .Y - mViewer.mVScrollBar.Value

                'If the top margin of the current page is not exposed, expose it.
                'If the top margin of the current page is exposed, we need to 
                'see if we need to go to the previous page.
                If intYOffsetFromView >= Viewer.OneHalfPageSpacingInPixels.Height Then
                    'Top margin of current page is exposed. Go ahead and set an 
                    'appropriate value for mViewer.mVScrollBar.Value.

                    If mintCurrentViewablePage > 1 Then
                        ' From an exposed top margin this lands on the same spot as
                        ' OnSmallDecrement: the previous page's bottom with its margin.
                        mViewer.mVScrollBar.Value = mPageLocations(mintCurrentViewablePage - 2).Y + _
                            mPageLocations(mintCurrentViewablePage - 2).Height - _
                           (mrvp.Height - Viewer.OneHalfPageSpacingInPixels.Height)
                        Me.mintCurrentViewablePage -= 1
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                        mViewer.PageNumber = mintCurrentViewablePage
                    End If
                Else
                    'Move exposed region of document toward top of document
                    'by one pagesize
                    If mViewer.mVScrollBar.Value - intMarginEdgeY < mrvp.Height Then
                        'Move the scroll position so that margin of spacing at
                        'the top of the page is exposed. Do not expose any other
                        'spacing.
                        mViewer.mVScrollBar.Value = intMarginEdgeY
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                    Else
                        mViewer.mVScrollBar.Value = (mViewer.mVScrollBar.Value - mrvp.Height)
                        Me.ComputePagesInView()
                        Me.ComputeCurrentViewablePage()
                        mrvp.Invalidate()
                        mrvp.Update()
                    End If
                End If

            End With

            e.NewValue = mViewer.mVScrollBar.Value

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SinglePageView.OnLargeDecrement.", ex)
        End Try

    End Sub

End Class

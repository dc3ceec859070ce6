' Manages a scrolling preview of a multi-page report. Each page gets a rectangle in one large
' virtual space, and the horizontal and vertical scroll bar values give the top-left corner of the
' panel's window into that space. Open and OnResize rebuild everything in a fixed order: paper
' size, layout, virtual size, scroll ranges, enabled bars and zoom text. The pages overlapping the
' window are then found by binary search with the class's own rectangle comparer, and the current
' page is chosen from them. Key, scroll, find and page-number requests all end by moving the
' scroll bars, recomputing the visible pages and invalidating the panel, while subclasses supply
' the layout, virtual size, vertical scrolling and the mapping from a page or found text to a
' scroll position.
Imports System.Drawing.Printing
Imports Draderex.Utils

Friend MustInherit Class ReportView : Implements IComparer

 'Scroll bar positions
 Public Const PAGE_NOT_FOUND As Integer = 0 '0 = invalid page number.

 Protected mrvp As ReportViewPanel

 Protected mViewer As Viewer

 'Virtual size
 Protected mVirtualSize As Size

 'Page currently being viewed
 Protected mintCurrentViewablePage As Integer

 ''' <summary>
 ''' One rectangle per page in virtual-view coordinates, indexed by page number minus one;
 ''' ComputePagesInView binary-searches it, so it must keep the ordering by upper-left corner
 ''' described further down.
 ''' </summary>
 Protected mPageLocations() As Rectangle

 ''' <summary>
 ''' 1-based page numbers overlapping the current view, kept in ascending order and empty when no
 ''' page overlaps; the copy constructor shares this same list instance with the view it copies.
 ''' </summary>
 Protected mPagesInView As New ArrayList

 'Thumb tracking flag
 Protected mblnThumbTracking As Boolean = False

 'PageScale
 Protected mScalablePaperSize As ScalablePaperSize

 ''' <summary>
 ''' Sentinel compared against FindTextToScrollPosition's result, where a match means the found text
 ''' needs no scrolling; it is Shared, so every view sees the same value.
 ''' </summary>
 Protected Shared mptNoChange As Point

 ''' <summary>
 ''' Starts at page 1 so that Open positions the view at the first page; page locations and paper
 ''' size stay unset until Open runs.
 ''' </summary>
 Public Sub New(ByVal rvp As ReportViewPanel)

  MyBase.New()

  mrvp = rvp
  mViewer = rvp.Viewer

  mintCurrentViewablePage = 1

 End Sub

 ''' <summary>
 ''' Takes over another view's state so a different subclass continues at the same page; arrays and
 ''' lists are reference types, so both objects share them, and the trailing OnResize re-lays the
 ''' pages with this subclass's own LayoutPages.
 ''' </summary>
 Public Sub New(ByVal rv As ReportView)
  MyBase.New()

  mrvp = rv.mrvp
  mViewer = rv.mViewer

  mVirtualSize = rv.mVirtualSize
  mintCurrentViewablePage = rv.mintCurrentViewablePage
  mPageLocations = rv.mPageLocations
  mPagesInView = rv.mPagesInView
  mblnThumbTracking = rv.mblnThumbTracking
  mScalablePaperSize = rv.mScalablePaperSize

  UpdateDisplayedPageSize()
  OnResize()

 End Sub

#Region "User action methods"

 Public MustOverride Sub OnPageUpKey()
 Public MustOverride Sub OnPageDownKey()
 Public MustOverride Sub OnUpArrowKey()
 Public MustOverride Sub OnDownArrowKey()

 Public Overridable Sub OnEnterKey()
  OnPageDownKey()
 End Sub
 Public Overridable Sub OnHomeKey()
  GotoFirstPage()
 End Sub
 Public Overridable Sub OnEndKey()
  GotoLastPage()
 End Sub
 Public Overridable Sub OnLeftArrowKey()
  GotoPreviousPage()
 End Sub
 Public Overridable Sub OnRightArrowKey()
  GotoNextPage()
 End Sub


 Public Sub FindText(ByVal intPageNumber As Integer)
  Try
   Dim rct As Rectangle
   Dim pt As Point

   ' The throwaway render pass runs at the current scaled size and margins before
   ' GetFindTextLocation is read below.
   DrawFindTextForLocation(intPageNumber)

   'Retrieve the location of the text
   rct = mViewer.Report.ReportFormatterObject.GetFindTextLocation

   'scroll to this position.
   pt = FindTextToScrollPosition(intPageNumber, rct)
   ' A negative coordinate means no usable position, and equality with mptNoChange means no scroll
   ' is needed; in both cases only the repaint below happens.
   If ((pt.X >= 0) And (pt.Y >= 0)) Then
    If (Not (pt.Equals(mptNoChange))) Then
     mViewer.mHScrollBar.Value = pt.X
     mViewer.mVScrollBar.Value = pt.Y
     ComputePagesInView()
     ComputeCurrentViewablePage()
    End If
   End If

   mrvp.Invalidate()

  Catch e As Exception
   GarreFenDlg.ShowError("An exception occurred in FindText.", e)
  Finally
  End Try
 End Sub

 ''' <summary>
 ''' Shifts a page-relative rectangle by that page's origin; e.g. a find rect at (30,40) on a page
 ''' placed at (20,1200) becomes (50,1240).
 ''' </summary>
 Protected Sub TranslateFindRectToVirtualViewRect(ByVal intPageNumber As Integer, ByRef rctFindTextLocation As Rectangle)
  With mPageLocations(intPageNumber - 1)
   rctFindTextLocation.Offset(.X, .Y)
  End With
 End Sub

 'Returns true if the Find Rect is contained within the view.
 Protected Function VirtualFindRectContainedInView(ByVal rctFindTextLocation As Rectangle) As Boolean
  Dim rctView As Rectangle
  rctView.X = mViewer.mHScrollBar.Value
  rctView.Y = mViewer.mVScrollBar.Value
  rctView.Width = mrvp.Width
  rctView.Height = mrvp.Height
  ' Requires full containment, so text cut by the panel edge counts as outside.
  If (rctView.Contains(rctFindTextLocation)) Then
   Return True
  Else
   Return False
  End If
 End Function

 Protected Sub SetFindTextHorizontalScrollPosition(ByVal rctFindTextLocation As Rectangle, ByRef intXPosition As Integer)

  'The target X position is designed to place the center of the found text in the center of the 
  'viewing area.
  If (mVirtualSize.Width = mrvp.Width) Then
   ' Virtual width equal to panel width leaves nothing to scroll, so the position is pinned at 0.
   intXPosition = 0
  Else
   ' Centres the text: with Left 400 and Width 100 the centre is 500 - 50 = 450, and a 300-pixel
   ' panel gives 450 - 150 = 300. No clamping happens here; ApplyScrollLimitConstraints does that.
   intXPosition = rctFindTextLocation.Right - (rctFindTextLocation.Width \ 2) - (mrvp.Width \ 2)
  End If
 End Sub

 ''' <summary>
 ''' Clamps a proposed top-left position to 0 through virtual size minus panel size; e.g. virtual
 ''' height 5000 and panel 600 cap Y at 4400.
 ''' </summary>
 Protected Sub ApplyScrollLimitConstraints(ByRef intXPosition As Integer, _
          ByRef intYPosition As Integer)
  If (intXPosition < 0) Then
   intXPosition = 0
  Else
   If (intXPosition > (mVirtualSize.Width - mrvp.Width)) Then
    intXPosition = mVirtualSize.Width - mrvp.Width
   End If
  End If

  If (intYPosition < 0) Then
   intYPosition = 0
  Else
   If (intYPosition > (mVirtualSize.Height - mrvp.Height)) Then
    intYPosition = mVirtualSize.Height - mrvp.Height
   End If
  End If
 End Sub

 Public Sub OnScrollRight()

  Dim intMax As Integer
  Dim sea As ScrollEventArgs
  With mViewer.mHScrollBar
   If (.Enabled) Then

    ' Largest value whose window still ends at the virtual edge; e.g. max 500, value 480 and
    ' SmallChange 50 give NewValue 500 rather than 530.
    intMax = mVirtualSize.Width - mrvp.Width

    If (intMax > .Value) Then
     sea = New ScrollEventArgs(ScrollEventType.SmallIncrement, _
          .SmallChange)
     If (intMax >= .Value + .SmallChange) Then
      sea.NewValue = .Value + .SmallChange
     Else
      sea.NewValue = intMax
     End If

     ' Routed through OnHScroll so subclasses overriding it also see keyboard scrolling.
     OnHScroll(sea)
    End If
   End If
  End With
 End Sub

 Public Sub OnScrollLeft()

  Dim sea As ScrollEventArgs
  With mViewer.mHScrollBar
   If (.Enabled) Then

    ' Mirror of OnScrollRight with a floor of 0 instead of a ceiling.
    If (.Value > 0) Then
     sea = New ScrollEventArgs(ScrollEventType.SmallDecrement, _
          .SmallChange)
     If ((.Value - .SmallChange) >= 0) Then
      sea.NewValue = .Value - .SmallChange
     Else
      sea.NewValue = 0
     End If

     OnHScroll(sea)
    End If
   End If
  End With
 End Sub

 ''' <summary>
 ''' The navigation methods all go through OnPageNumberChange and do nothing when the target would
 ''' leave 1..TotalPages.
 ''' </summary>
 Public Overridable Sub GotoFirstPage()
  If (mViewer.Report.TotalPages > 0) Then OnPageNumberChange(1)
 End Sub

 Public Overridable Sub GotoPreviousPage()
  If (mintCurrentViewablePage > 1) Then OnPageNumberChange(mintCurrentViewablePage - 1)
 End Sub

 Public Overridable Sub GotoNextPage()
  If (mintCurrentViewablePage < mViewer.Report.TotalPages) Then OnPageNumberChange(mintCurrentViewablePage + 1)
 End Sub

 Public Overridable Sub GotoLastPage()
  If (mViewer.Report.TotalPages > 0) Then OnPageNumberChange(mViewer.Report.TotalPages)
 End Sub

#End Region

#Region "Responses to Viewer events"

 ''' <summary>
 ''' Only the visible-page list is recomputed here; the current page is left as it was.
 ''' </summary>
 Public Overridable Sub OnHScroll(ByVal e As ScrollEventArgs)
  mViewer.mHScrollBar.Value = e.NewValue
  ComputePagesInView()
  mrvp.Invalidate()
 End Sub

 Public MustOverride Sub OnVScroll(ByVal e As ScrollEventArgs)

 Public Overridable Sub OnPageScaleChange()
  OnResize()
 End Sub

 ''' <summary>
 ''' Asks the paper-size object to rescale for the viewer's mode; in Zoom mode a combo value of 150
 ''' becomes a scale of 1.5 through ScalePercentage.
 ''' </summary>
 Protected Sub SetPageScale()
  Select Case (mViewer.PageScale)
   Case Viewer.PageScaleType.FitInWindow
    ScaleFitInWindow()
   Case Viewer.PageScaleType.FitWidth
    ScaleFitWidth()
   Case Viewer.PageScaleType.Zoom
    ScalePercentage(mViewer.ViewerToolbar.mcboZoom.GetZoomPercentage)
  End Select

 End Sub

 Public Sub OnNoHint()
  OnResize()
 End Sub

 ''' <summary>
 ''' The argument is not used: Draw reads mViewer.ShowMargins itself, so a repaint is all that is
 ''' needed.
 ''' </summary>
 Public Sub ShowMargins(ByVal blnShow As Boolean)
  mrvp.Invalidate()
 End Sub

 Public Sub Open()
  ' One rectangle per report page, so mPageLocations(n - 1) belongs to page n.
  ReDim mPageLocations(0 To mViewer.Report.TotalPages - 1)
  'Allocate the scalable paper size
  AllocateScalablePaperSize()
  UpdateDisplayedPageSize()
  LayoutPages()
  SetVirtualViewSize()
  SetScrollBarVirtualView()
  SetScrollBarsChangeValues()
  DisplayScrollBars()
  UpdateDisplayedZoomPercentage()
  ' Moves to the page set by the constructor or kept from a copied view, refreshing the
  ' visible-page list.
  OnPageNumberChange(mintCurrentViewablePage)
  mrvp.Invalidate()
 End Sub

 ''' <summary>
 ''' Only clears the visible-page list, so Draw and hit-testing see no pages until the next
 ''' recompute.
 ''' </summary>
 Public Sub Close()
  mPagesInView.Clear()
 End Sub

 ''' <summary>
 ''' Paper size is recomputed only when its name or orientation changed, then the size label is
 ''' redrawn and the pages are re-laid.
 ''' </summary>
 Public Overridable Sub OnPageSetupOrPrintDialogChange()
  UpdateScalablePaperSize()
  UpdateDisplayedPageSize()
  OnResize()
 End Sub

 Public Overridable Sub OnPageNumberChange(ByVal intPageNumber As Integer)
  Try
   Dim pt As Point
   pt = PageToScrollPosition(intPageNumber)
   ' Subclasses report an unusable page with a negative coordinate; leaving the Try then skips all
   ' scroll and repaint work.
   If ((pt.X < 0) Or (pt.Y < 0)) Then
    Exit Try
   End If

   'The position is valid.
   mViewer.mHScrollBar.Value = pt.X
   mViewer.mVScrollBar.Value = pt.Y
   ComputePagesInView()
   ComputeCurrentViewablePage()
   mrvp.Invalidate()

  Catch e As Exception
   GarreFenDlg.ShowError("An exception occurred in OnPageNumberChange.", e)
  Finally
  End Try
 End Sub

 ''' <summary>
 ''' Unlike Open, this restores the scroll bars to the current page so it stays in view after a size
 ''' or scale change, and it reapplies the last find result if there is one.
 ''' </summary>
 Public Sub OnResize()
  LayoutPages()
  SetVirtualViewSize()
  SetScrollBarVirtualView()
  SetScrollBarsChangeValues()
  DisplayScrollBars()
  UpdateDisplayedZoomPercentage()
  SetScrollBarValues()
  ComputePagesInView()
  ComputeCurrentViewablePage()
  mrvp.Invalidate()
  If Not (mrvp.LastPageTextFound Is Nothing) Then mrvp.UpdateView(ReportViewPanel.UpdateHint.FindTextHint, mrvp.LastPageTextFound)
 End Sub

 ''' <summary>
 ''' Scaled sizes are recomputed before the relayout so the layout uses them.
 ''' </summary>
 Public Sub OnDisplayChange()
  RecomputeScalablePaperSize()
  OnResize()
 End Sub


#End Region

#Region "Selection methods"

 ''' <summary>
 ''' Selects from the top-left pixel of page 1 to the bottom-right pixel of the last page in
 ''' page-relative coordinates; e.g. a last page 816 pixels wide ends at X 815. The active tool
 ''' picks text or column selection.
 ''' </summary>
 Public Sub SelectAll()
  Dim rf As ReportFormatter
  rf = mViewer.Report.ReportFormatterObject
  rf.SetFirstSelectedPage(1)
  rf.SetFirstSelectedX(0)
  rf.SetFirstSelectedY(0)
  rf.SetLastSelectedPage(mViewer.Report.TotalPages)
  rf.SetLastSelectedX(mPageLocations(mViewer.Report.TotalPages - 1).Width - 1)
  rf.SetLastSelectedY(mPageLocations(mViewer.Report.TotalPages - 1).Height - 1)
  If (mViewer.Tool = Viewer.ToolType.TextSelectTool) Then
   rf.SetSelectionOption(ReportFormatter.SelectionOption.SO_TEXT)
  Else
   rf.SetSelectionOption(ReportFormatter.SelectionOption.SO_COLUMN)
  End If
  mrvp.Invalidate()
  rf = Nothing
 End Sub

 ''' <summary>
 ''' Same pattern as SelectAll, but both ends use the current page number.
 ''' </summary>
 Public Sub SelectCurrentPage()
  Dim rf As ReportFormatter
  rf = mViewer.Report.ReportFormatterObject
  rf.SetFirstSelectedPage(mintCurrentViewablePage)
  rf.SetFirstSelectedX(0)
  rf.SetFirstSelectedY(0)
  rf.SetLastSelectedPage(mintCurrentViewablePage)
  rf.SetLastSelectedX(mPageLocations(mViewer.Report.TotalPages - 1).Width - 1)
  rf.SetLastSelectedY(mPageLocations(mViewer.Report.TotalPages - 1).Height - 1)
  If (mViewer.Tool = Viewer.ToolType.TextSelectTool) Then
   rf.SetSelectionOption(ReportFormatter.SelectionOption.SO_TEXT)
  Else
   rf.SetSelectionOption(ReportFormatter.SelectionOption.SO_COLUMN)
  End If
  mrvp.Invalidate()
  rf = Nothing
 End Sub

 Public Sub DeselectAll()
  Dim rf As ReportFormatter
  rf = mViewer.Report.ReportFormatterObject
  ' Page 0 on both ends together with SO_NONE marks the absence of a selection.
  rf.SetFirstSelectedPage(0)
  rf.SetLastSelectedPage(0)
  rf.SetSelectionOption(ReportFormatter.SelectionOption.SO_NONE)
  rf = Nothing
  mrvp.Invalidate()
 End Sub

#End Region

#Region "Positions, Locations, etc."

 ''' <summary>
 ''' Hit-test result: pt is relative to the hit page's top-left corner, intPageNumber is 1-based or
 ''' PAGE_NOT_FOUND, and intPageWidth is the scaled page width in pixels.
 ''' </summary>
 Public Structure RelativePagePosition
  Public pt As Point
  Public intPageNumber As Integer
  Public intPageWidth As Integer
 End Structure

 Public Function TranslateMousePositionToPagePosition(ByVal intX As Integer, _
           ByVal intY As Integer, _
           Optional ByVal blnMustContainPoint As Boolean = False) As RelativePagePosition
  Dim pos As RelativePagePosition
  ' Converts panel coordinates to virtual coordinates by adding the scroll offsets.
  pos.pt.X = intX + mViewer.mHScrollBar.Value
  pos.pt.Y = intY + mViewer.mVScrollBar.Value
  pos.intPageWidth = mScalablePaperSize.ScaledSizeInPixels.Width

  Dim intPageNumber As Integer

  ' Only pages in view are tested, in ascending order, and the first match wins. Example: scroll
  ' (0,1000), mouse (50,20) and page 3 at (10,950) give virtual (50,1020) and page point (40,70).
  For Each intPageNumber In mPagesInView
   With mPageLocations(intPageNumber - 1)
    ' With blnMustContainPoint the point must lie inside the page; otherwise only the Y band
    ' counts, so a point beside a page still maps to it, possibly with a negative or oversized X.
    If (blnMustContainPoint) Then
     If (.Contains(pos.pt)) Then
      pos.intPageNumber = intPageNumber
      pos.pt.X -= .X
      pos.pt.Y -= .Y
      Return pos
     End If
    Else
     'Does the point fall in the Y region of this page?
     If ((pos.pt.Y >= .Y) And (pos.pt.Y <= (.Y + (.Height - 1)))) Then
      'Yes... found the page
      pos.intPageNumber = intPageNumber
      pos.pt.X -= .X
      pos.pt.Y -= .Y
      Return pos
     End If
    End If
   End With
  Next

  'The position does not overlay a page
  pos.intPageNumber = PAGE_NOT_FOUND
  Return pos
 End Function

 Public Sub GetPagesInViewRange(ByRef intStartPage As Integer, ByRef intEndPage As Integer)
  Dim intPageNumber As Integer
  ' When no page is in view, start stays 9999999 and end stays -1, so callers see start greater
  ' than end.
  intStartPage = 9999999 'huge
  intEndPage = -1

  For Each intPageNumber In mPagesInView
   If (intPageNumber < intStartPage) Then intStartPage = intPageNumber
   If (intPageNumber > intEndPage) Then intEndPage = intPageNumber
  Next

 End Sub

#End Region

#Region "Management of ScrollBar control and Application Zoom Percentage Toolstripcombo"

 Protected Overridable Sub SetScrollBarsChangeValues()
  With mViewer.mVScrollBar
   ' LargeChange equals the panel size, so with Maximum at virtual size minus 1 the user can
   ' scroll exactly to virtual size minus panel size. SmallChange is a tenth of page 1 plus
   ' spacing; e.g. 1100 plus 40 gives 114.
   .LargeChange = mrvp.Height
   .SmallChange = (mPageLocations(0).Height + Viewer.PageSpacingInPixels.Height) \ 10
  End With

  With mViewer.mHScrollBar
   .LargeChange = mrvp.Width
   .SmallChange = (mPageLocations(0).Width + Viewer.PageSpacingInPixels.Width) \ 10
  End With
 End Sub

 Protected Sub UpdateDisplayedZoomPercentage()
  ' A scale of 1.25 is shown as 125 percent, the inverse of ScalePercentage.
  mViewer.ViewerToolbar.mcboZoom.SetZoomPercentage(mScalablePaperSize.ScalePercentage * 100.0F)
 End Sub
 Protected Sub UpdateDisplayedPageSize()
  With mScalablePaperSize
   ' Values are divided by 100 and shown as inches, so 850 x 1100 reads 8.5 x 11 in; Update after
   ' Invalidate repaints the label at once.
   mViewer.mtxtPaperSize.Text = (.Width / 100) & " x " & (.Height / 100) & " in"
  End With
  mViewer.mtxtPaperSize.Invalidate()
  mViewer.mtxtPaperSize.Update()
 End Sub

 Private Sub UpdateScalablePaperSize()
  Dim blnNeedRecompute As Boolean
  Dim blnNeedRecomputeLandscape As Boolean
  Dim blnNeedRecomputePaperName As Boolean
  Dim pagesettings As PageSettings

  pagesettings = mViewer.Report.DefaultPageSettings

  blnNeedRecompute = False

  With mScalablePaperSize

   ' Paper is compared by name and orientation only; ComputeSizes runs at most once, even when
   ' both changed.
   blnNeedRecomputePaperName = Not (pagesettings.PaperSize.PaperName.Equals(.PaperSize.PaperName))

   If (blnNeedRecomputePaperName) Then
    .PaperSize = pagesettings.PaperSize
    blnNeedRecompute = True
   End If

   blnNeedRecomputeLandscape = Not (pagesettings.Landscape = .Landscape)
   If (blnNeedRecomputeLandscape) Then
    .Landscape = pagesettings.Landscape
    blnNeedRecompute = True
   End If

   If (blnNeedRecompute) Then
    .ComputeSizes()
   End If

  End With

 End Sub

 Private Sub SetScrollBarValues()
  Dim pt As Point

  Try

   ' Current page 0 scrolls to the origin; otherwise the page's scroll position is used, and a
   ' negative coordinate leaves both bars as they were.
   If (mintCurrentViewablePage = 0) Then
    pt.X = 0
    pt.Y = 0
   Else
    pt = PageToScrollPosition(mintCurrentViewablePage)
    If ((pt.Y < 0) Or (pt.X < 0)) Then
     Exit Try
    End If
   End If

   mViewer.mHScrollBar.Value = pt.X
   mViewer.mVScrollBar.Value = pt.Y

  Catch e As Exception
   GarreFenDlg.ShowError("An exception occurred in SetScrollBarValues.", e)
  Finally
  End Try

 End Sub

 Protected Sub DisplayScrollBars()
  ' A bar is enabled only when the virtual extent is strictly larger than the panel.
  If (mVirtualSize.Width > mrvp.Width) Then
   mViewer.mHScrollBar.Enabled = True
  Else
   mViewer.mHScrollBar.Enabled = False
  End If

  If (mVirtualSize.Height > mrvp.Height) Then
   mViewer.mVScrollBar.Enabled = True
  Else
   mViewer.mVScrollBar.Enabled = False
  End If
 End Sub

 Protected Sub SetScrollBarVirtualView()
  Try
   mViewer.mHScrollBar.Minimum = 0
   ' Maximum is virtual size minus 1 but never below 1, so an empty or one-pixel virtual view
   ' still gives the bar a valid range.
   If ((mVirtualSize.Width - 1) <= 0) Then
    mViewer.mHScrollBar.Maximum = 1
   Else
    mViewer.mHScrollBar.Maximum = mVirtualSize.Width - 1
   End If

   mViewer.mVScrollBar.Minimum = 0
   If ((mVirtualSize.Height - 1) <= 0) Then
    mViewer.mVScrollBar.Maximum = 1
   Else
    mViewer.mVScrollBar.Maximum = mVirtualSize.Height - 1
   End If

   ' With no room to scroll on an axis, that bar is reset to 0 so the window is not left offset.
   If (mVirtualSize.Width = mrvp.Width) Then
    mViewer.mHScrollBar.Value = 0
   End If

   If (mVirtualSize.Height = mrvp.Height) Then
    mViewer.mVScrollBar.Value = 0
   End If

  Catch e As Exception
   GarreFenDlg.ShowError("An exception occurred in SetScrollBarVirtualView.", e)
  Finally
  End Try
 End Sub

#End Region

#Region "Display Methods"

 ''' <summary>
 ''' Renders one page onto a discarded 1x1 bitmap with the same scaled size and margins as Draw;
 ''' FindText calls it before reading the find location. Both GDI objects are disposed in Finally
 ''' even if drawing throws.
 ''' </summary>
 Public Sub DrawFindTextForLocation(ByVal intPageNumber As Integer)
  Dim bmp As Bitmap = Nothing
  Dim gDisplay As Graphics = Nothing
  Dim pagesettings As PageSettings
  Dim ReportPage As AMSReportPage
  Dim m As New Margins

  Try

   pagesettings = mViewer.Report.DefaultPageSettings
   With mScalablePaperSize

    ' Margins are cloned before scaling so the report's own page settings are not altered; with
    ' margins hidden they are all zero.
    If (mViewer.ShowMargins) Then
     m = CType(pagesettings.Margins.Clone(), Margins)
     .ScaleMargins(m)
    Else
     With m
      .Left = 0
      .Top = 0
      .Right = 0
      .Bottom = 0
     End With
    End If

    'Create a bitmap surface on which to draw the report
    bmp = New Bitmap(1, 1)
    gDisplay = Graphics.FromImage(bmp)

    'Set the page size for the user drawing area.
    ReportPage = New AMSReportPage
    With ReportPage
     .ReportFormatterObject = mViewer.Report.ReportFormatterObject
     .Width = mScalablePaperSize.ScaledSizeInPixels.Width
     .Height = mScalablePaperSize.ScaledSizeInPixels.Height
     .Margins = m
     .FormatOperation = ReportFormatter.FormatOperation.FO_RENDER_TO_DISPLAY

     .PageNumber = intPageNumber
     .Draw(gDisplay, 0, 0)
    End With
   End With

  Finally
   If (Not (bmp Is Nothing)) Then bmp.Dispose()
   If (Not (gDisplay Is Nothing)) Then gDisplay.Dispose()
  End Try

 End Sub

 'This method displays the report starting at the current viewable page
 Public Sub Draw(ByVal gDisplay As Graphics)

  Dim intPageNumber As Integer
  Dim pagesettings As PageSettings
  Dim ReportPage As AMSReportPage
  Dim m As New Margins

  ' Nothing is drawn while no page is current.
  If (mintCurrentViewablePage <> 0) Then

   pagesettings = mViewer.Report.DefaultPageSettings
   With mScalablePaperSize

    If (mViewer.ShowMargins) Then
     m = CType(pagesettings.Margins.Clone(), Margins)
     .ScaleMargins(m)
    Else
     With m
      .Left = 0
      .Top = 0
      .Right = 0
      .Bottom = 0
     End With
    End If

    'Set the page size for the user drawing area.
    ReportPage = New AMSReportPage()
    With ReportPage
     .ReportFormatterObject = mViewer.Report.ReportFormatterObject
     .Width = mScalablePaperSize.ScaledSizeInPixels.Width
     .Height = mScalablePaperSize.ScaledSizeInPixels.Height
     .Margins = m
     .FormatOperation = ReportFormatter.FormatOperation.FO_RENDER_TO_DISPLAY
    End With

    'Draw all of the page images using the page scale passed in.
    With mrvp
     ' One page object is reused with only PageNumber changing; each page is drawn at its virtual
     ' origin minus the scroll values, e.g. a page at (20,1200) with scroll (0,1000) is drawn at
     ' (20,200).
     For Each intPageNumber In mPagesInView
      ReportPage.PageNumber = intPageNumber
      ReportPage.Draw(gDisplay, _
         mPageLocations(intPageNumber - 1).X - mViewer.mHScrollBar.Value, _
         mPageLocations(intPageNumber - 1).Y - mViewer.mVScrollBar.Value)
     Next
    End With

   End With

  End If

 End Sub

#End Region

#Region "Computation methods"

 Protected Sub ComputePagesInView()
  Try

   mPagesInView.Clear()

   ' A zero panel height is replaced by 10 so the view rectangle passed to the search is never
   ' empty.
   If (mrvp.Height = 0) Then
    mrvp.Height = 10
   End If

   Dim rctView As New Rectangle(mViewer.mHScrollBar.Value, mViewer.mVScrollBar.Value, _
           mrvp.Width, mrvp.Height)

   'page location list is sorted by upper left coordinate, so
   'we cannot binary search on intersection.  Binary search on
   'contains instead.  If we find a page on which the view overlaps,
   'then expand from there.

   Dim intIndex As Integer
   Dim p As Integer

   ' The comparer returns 0 for any overlap, so the search lands on some overlapping page, not
   ' necessarily the first; a negative index leaves the list empty.
   intIndex = Array.BinarySearch(mPageLocations, rctView, Me)

   If (intIndex >= 0) Then
    mPagesInView.Add(intIndex + 1)
    ' Overlapping pages are taken as contiguous in array order: each scan stops at the first
    ' non-overlap, and Insert(0) keeps the list ascending.
    For p = intIndex + 1 To mPageLocations.Length - 1
     If (icCompare(mPageLocations(p), rctView) = 0) Then
      mPagesInView.Add(p + 1)
     Else
      Exit For
     End If
    Next
    For p = intIndex - 1 To 0 Step -1
     If (icCompare(mPageLocations(p), rctView) = 0) Then
      mPagesInView.Insert(0, p + 1)
     Else
      Exit For
     End If
    Next
   End If

  Catch e As Exception
   GarreFenDlg.ShowError("An exception occurred in ComputePagesInView.", e)
  Finally
  End Try

 End Sub

 ''' <summary>
 ''' No page in view gives PAGE_NOT_FOUND and one page gives that page. Otherwise the first of the
 ''' first two pages that is fully visible wins, else the taller visible strip, with ties going to
 ''' the earlier page; e.g. 250 rows of page 4 against 350 rows of page 5 make page 5 current.
 ''' </summary>
 Protected Sub ComputeCurrentViewablePage()
  Dim intTopPage As Integer
  Dim intBottomPage As Integer
  Dim rctView As Rectangle
  Dim rctIntersectTop As Rectangle
  Dim rctIntersectBottom As Rectangle

  If (mPagesInView.Count = 0) Then
   mintCurrentViewablePage = PAGE_NOT_FOUND
  ElseIf (mPagesInView.Count = 1) Then
   'There is only 1 page in the view, so the current viewable page is this page
   mintCurrentViewablePage = DirectCast(mPagesInView(0), Integer)
  Else
   'At least two pages are in view.
   'If we cannot see more than half of any partial page, then we need to compare the
   'top most visible page to the next page number. If the next page number contains
   'more of the view rect, then the second page is the current viewable page

   'Top and bottom are relative to each other, not the real top and bottom
   'Page locations are sorted by upper left coordinate
   'so viewing straight down, 1 is at the top and 2 is right beneath it

   rctView.X = mViewer.mHScrollBar.Value
   rctView.Y = mViewer.mVScrollBar.Value
   rctView.Width = mrvp.Width
   rctView.Height = mrvp.Height

   intTopPage = DirectCast(mPagesInView(0), Integer)
   If (rctView.Contains(mPageLocations(intTopPage - 1))) Then
    'We are viewing the whole page, so make this the current viewable page
    mintCurrentViewablePage = intTopPage
   Else
    'We need to figure out which is larger: the top page or the bottom.
    'The larger of the two get the honor
    intBottomPage = DirectCast(mPagesInView(1), Integer)
    If (rctView.Contains(mPageLocations(intBottomPage - 1))) Then
     'We are viewing the full page, so make this the current viewable page
     mintCurrentViewablePage = intBottomPage
    Else
     'We have to work out which has the greatest area in the view region
     rctIntersectTop = Rectangle.Intersect(rctView, mPageLocations(intTopPage - 1))
     rctIntersectBottom = Rectangle.Intersect(rctView, mPageLocations(intBottomPage - 1))

     If (rctIntersectTop.Height >= rctIntersectBottom.Height) Then
      mintCurrentViewablePage = intTopPage
     Else
      mintCurrentViewablePage = intBottomPage
     End If
    End If
   End If
  End If

  'the current viewable page may have changed, notify the viewer
  mViewer.PageNumber = mintCurrentViewablePage

 End Sub

 Private Sub AllocateScalablePaperSize()
  Dim pagesettings As PageSettings
  pagesettings = mViewer.Report.DefaultPageSettings
  ' Missing page settings or a failing paper-size constructor mark the viewer's report as in error
  ' and rethrow, so Open stops before any layout.
  If (pagesettings Is Nothing) Then
   If (Not (mViewer Is Nothing)) Then mViewer.mReportHasError = True
   Throw New Exception("PageSettings could not be set.")
  Else
   Try
    mScalablePaperSize = New ScalablePaperSize(pagesettings.PaperSize, pagesettings.Landscape, mViewer)
   Catch e As Exception
    If (Not (mViewer Is Nothing)) Then mViewer.mReportHasError = True
    Throw (e)
   End Try
  End If
 End Sub

 Protected Sub RecomputeScalablePaperSize()
  mScalablePaperSize.ComputeSizes()
 End Sub

 ''' <summary>
 ''' Orders rectangles by rows, then columns: -1 when x lies wholly above y, or wholly left while
 ''' overlapping vertically, 1 for below or right, and 0 on any overlap. E.g. page (0,0,100,200)
 ''' against a view at Y 150, height 100 gives 0, while a page at Y 300 gives 1 because 300 &gt;
 ''' 249.
 ''' </summary>
 Private Function icCompare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
  Dim rct1 As Rectangle = CType(x, Rectangle)
  Dim rct2 As Rectangle = CType(y, Rectangle)

  If ((rct1.Bottom - 1) < rct2.Top) Then
   Return -1
  ElseIf ((rct1.Top) > (rct2.Bottom - 1)) Then
   Return 1
  ElseIf ((rct1.Right - 1) < rct2.Left) Then
   Return -1
  ElseIf ((rct1.Left) > (rct2.Right - 1)) Then
   Return 1
  End If
  Return 0
 End Function

#End Region

#Region "PageScaling and SizeComputation methods"

 Protected Sub ScaleFitInWindow()
  ' "Fit in window" means to scale the image so that the entire page will just fit
  ' vertically and horizontally into the given view.
  ' Therefore, find which is larger, the width or the height of the view.
  ' Then scale the cocomponent (width or height) that results in the largest image size (the one that fits,
  ' of course).
  Dim sz As New Size(mrvp.Width, mrvp.Height)
  'Viewer.OneHalfPageSpacingInPixels holds the margin of about 1/2"; times two for top and bottom of the page
  sz.Width = sz.Width - (Viewer.OneHalfPageSpacingInPixels.Width * 2)
  sz.Height = sz.Height - (Viewer.OneHalfPageSpacingInPixels.Height * 2)
  mScalablePaperSize.ScaleFitInWindow(sz)
 End Sub

 Protected Sub ScaleFitWidth()
  Dim sz As Size
  Try
   'Margins already set
   sz = New Size(mrvp.Width, mrvp.Height)
   ' Only the width is reduced by the page spacing; the height is passed through unchanged.
   sz.Width = sz.Width - Viewer.PageSpacingInPixels.Width
   mScalablePaperSize.ScaleFitWidth(sz)
  Catch e As Exception
   ' Wraps the failure with this method's name and keeps the original as InnerException.
   Throw (New Exception("An exception occurred in ReportView.ScaleFitWidth.", e))
  End Try
 End Sub

 Private Sub ScalePercentage(ByVal sngScale As Single)
  ' Percent to factor: 150 becomes 1.5.
  mScalablePaperSize.ScalePercentage = sngScale / 100.0F
 End Sub

#End Region

 ''' <summary>
 ''' Moves the bar by a drag delta kept within 0 and virtual width minus panel width, setting
 ''' blnUpdate only when it moved, so the caller must initialise it. E.g. virtual 1000, panel 400,
 ''' value 550 and delta 100 cap the delta at 50, giving 600.
 ''' </summary>
 Protected Sub DragScrollX(ByVal intDeltaX As Integer, ByRef blnUpdate As Boolean)
  Dim intMax As Integer
  With mViewer.mHScrollBar
   If (.Enabled) Then
    If ((intDeltaX > 0) And (.Value < (mVirtualSize.Width - mrvp.Width))) Then
     intMax = mVirtualSize.Width - mrvp.Width - .Value
     If (intDeltaX > intMax) Then intDeltaX = intMax
     .Value += intDeltaX
     blnUpdate = True
    ElseIf ((intDeltaX < 0) And (.Value > 0)) Then
     If ((.Value + intDeltaX) >= 0) Then
      .Value += intDeltaX
     Else
      .Value = 0
     End If
     blnUpdate = True
    End If
   End If
  End With
 End Sub

 Public MustOverride Sub DragScroll(ByVal intDeltaX As Integer, ByVal intDeltaY As Integer)

 ''' <summary>
 ''' Leaves mrvp, mViewer and the current page unset, unlike the other two constructors.
 ''' </summary>
 Public Sub New()
  MyBase.New()
 End Sub

 Public MustOverride Function CanScroll() As Boolean

 ''' <summary>
 ''' Called before SetVirtualViewSize in both Open and OnResize.
 ''' </summary>
 Protected MustOverride Overloads Sub LayoutPages()

 ''' <summary>
 ''' Callers treat a negative X or Y from this and PageToScrollPosition as no valid position.
 ''' </summary>
 Protected MustOverride Overloads Function FindTextToScrollPosition(ByVal intPageNumber As Integer, ByVal rctFindTextLocation As Rectangle) As Point

 Protected MustOverride Overloads Function PageToScrollPosition(ByVal intPageNumber As Integer) As Point

 Protected MustOverride Overloads Sub SetVirtualViewSize()

End Class

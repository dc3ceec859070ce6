' Renders report pages one at a time into a thumbnail picture box through an AMSREPORTFORMATTER
' instance. LoadThumbnail runs a PREP operation on the report file to learn the page count and
' orientation, then ShowPage draws page 1; each later page change builds a fresh bitmap, hands its
' device context to the formatter and runs a PAGE operation. crntPage and mTotalPages are shared
' by the navigation methods, and mThumbnailLoaded holds back re-rendering on resize until a load
' has succeeded.
Imports Draderex.Utils
Imports DevExpress.XtraEditors

Public Class ReportViewerThumbnail



    ''' <summary>
    ''' One formatter serves the form's whole life; the report file name set in LoadThumbnail stays
    ''' on it for every later ShowPage call.
    ''' </summary>
    Dim rf As New AMSREPORTFORMATTER.AMSREPORTFORMATTER


    Private mTotalPages As Integer
    Private crntPage As Integer
    Private mPageOrientation As Integer
    Private mImgWidth As Integer
    Private mImgHeight As Integer
    Private mThumbnailLoaded As Boolean

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim rect As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.Bounds

        ' Cases are tried in order: width 1024 or less gives 230 by 200, more than 1440 gives 290
        ' by 260, and the last case catches the range between, so a 1280-wide screen gives 260 by
        ' 230. The catch-all must stay last.
        Select Case rect.Width
            Case Is <= 1024
                Me.Size = New System.Drawing.Size(230, 200)
            Case Is > 1440
                Me.Size = New System.Drawing.Size(290, 260)
            Case Is > -1
                Me.Size = New System.Drawing.Size(260, 230)
        End Select

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub LoadThumbnail(ByVal ReportFileName As String)
        Dim imgGrph As System.Drawing.Graphics = Nothing
        Try
            Dim frmt As Integer = AMSREPORTFORMATTER.FormatType.PREP
            ' The handle is kept whole for ReleaseHdc; the formatter takes its 32-bit value.
            Dim h As IntPtr
            rf.SetReportFileName(ReportFileName)
            rf.SetFormatOperation(frmt)
            rf.ExecuteFormatOperation()
            ' An empty string means the PREP operation succeeded; any text is shown and the load
            ' stops with mThumbnailLoaded still False.
            Dim rfErrMsg As String = rf.GetErrorMsg()
            If rfErrMsg <> "" Then
                XtraMessageBox.Show(rfErrMsg)
                Exit Sub
            End If
            mTotalPages = rf.GetTotalReportPages()
            mPageOrientation = rf.GetPageOrientation()
            ' Any orientation value other than 1 sizes the bitmap from the picture box width, and
            ' the other branch takes the box height as the bitmap width. The factor is 17/22, so a
            ' 220-pixel width gives a 170-pixel height.
            If mPageOrientation <> 1 Then 'Landscape
                mImgWidth = PictureBox1.Width
                mImgHeight = mImgWidth * 0.7727272727272727
                Dim tmpBmp As New System.Drawing.Bitmap(mImgWidth, mImgHeight)
                PictureBox1.Image = tmpBmp
                imgGrph = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            Else
                mImgWidth = PictureBox1.Height
                mImgHeight = mImgWidth * 0.7727272727272727
                Dim tmpBmp As New System.Drawing.Bitmap(mImgWidth, mImgHeight)
                PictureBox1.Image = tmpBmp
                imgGrph = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            End If
            imgGrph.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            ' The formatter draws through a raw device context, so the Graphics must hand out its
            ' HDC; a zero handle stops the load, and Finally still disposes the Graphics.
            h = imgGrph.GetHdc()
            If h = 0 Then
                XtraMessageBox.Show(Me, "Failed to get HDC for Image.")
                Exit Sub
            End If
            rf.SetHDC(h.ToInt32)

            rf.SetRenderBitmapWidth(PictureBox1.Image.Width)
            rf.SetRenderBitmapHeight(PictureBox1.Image.Height)
            rf.SetColorRefLeft(RGB(200, 240, 255))
            rf.SetColorRefRight(RGB(234, 250, 255))
            rf.SetColorRefLine(RGB(0, 98, 123))

            ' Page numbers start at 1 here and in all navigation methods.
            crntPage = 1
            ShowPage(crntPage)

            imgGrph.ReleaseHdc(h)
            mThumbnailLoaded = True
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in LoadThumbnail.", ex)
        Finally
            If Not imgGrph Is Nothing Then imgGrph.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new bitmap on every call, so a resized picture box gets a thumbnail at its new
    ''' size; the HDC, size and colours are set on the formatter again before the PAGE operation.
    ''' </summary>
    Private Sub ShowPage(ByVal PageNumToShow As Integer)
        Dim imgGrph As System.Drawing.Graphics = Nothing
        Try
            ' The handle is kept whole for ReleaseHdc; the formatter takes its 32-bit value.
            Dim h As IntPtr
            Dim frmt As Integer
            If mPageOrientation <> 1 Then  'Landscape
                mImgWidth = PictureBox1.Width
                mImgHeight = mImgWidth * 0.7727272727272727
            Else
                mImgWidth = PictureBox1.Height
                mImgHeight = mImgWidth * 0.7727272727272727
            End If
            Dim bmp As New System.Drawing.Bitmap(mImgWidth, mImgHeight)
            PictureBox1.Image = bmp
            imgGrph = System.Drawing.Graphics.FromImage(PictureBox1.Image)
            imgGrph.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            h = imgGrph.GetHdc()
            If h = 0 Then
                XtraMessageBox.Show(Me, "Failed to get HDC for Image.")
                Exit Sub
            End If

            rf.SetHDC(h.ToInt32)
            rf.SetRenderBitmapWidth(PictureBox1.Image.Width)
            rf.SetRenderBitmapHeight(PictureBox1.Image.Height)
            rf.SetColorRefLeft(RGB(200, 240, 255))
            rf.SetColorRefRight(RGB(234, 250, 255))
            rf.SetColorRefLine(RGB(0, 98, 123))

            frmt = AMSREPORTFORMATTER.FormatType.PAGE
            rf.SetCurrentReportPage(PageNumToShow)
            rf.SetFormatOperation(frmt)
            rf.ExecuteFormatOperation()
            ' The HDC is released before Finally disposes the Graphics, since GDI+ calls on it
            ' fail while the handle is held. The title is updated even when the formatter then
            ' reports an error.
            imgGrph.ReleaseHdc(h)
            Text = "Report Page " & PageNumToShow.ToString() & " of " & mTotalPages.ToString()

            Dim errMsg As String = rf.GetErrorMsg()
            If errMsg <> "" Then
                XtraMessageBox.Show(errMsg)
                Exit Sub
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in ShowPage.", ex)
        Finally
            If Not imgGrph Is Nothing Then imgGrph.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Page Up, Up and Left go back a page; Page Down (Keys.Next), Down and Right go forward; Home
    ''' and End jump to the ends.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.PageUp, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Left
                PriorPage()
            Case System.Windows.Forms.Keys.Next, System.Windows.Forms.Keys.Down, System.Windows.Forms.Keys.Right
                NextPage()
            Case System.Windows.Forms.Keys.Home
                ShowFirst()
            Case System.Windows.Forms.Keys.End
                ShowLast()
        End Select
    End Sub

    Public Sub PriorPage()
        If crntPage > 1 Then
            crntPage = crntPage - 1
            ShowPage(crntPage)
        End If
    End Sub

    Public Sub NextPage()
        ' The upper bound is the page count from the PREP operation, so this does nothing on the
        ' last page.
        If crntPage < mTotalPages Then
            crntPage = crntPage + 1
            ShowPage(crntPage)
        End If
    End Sub

    Public Sub ShowFirst()
        ' Returning early when already on the target page avoids a needless re-render.
        If crntPage = 1 Then Exit Sub
        crntPage = 1
        ShowPage(crntPage)
    End Sub

    Public Sub ShowLast()
        If crntPage = mTotalPages Then Exit Sub
        crntPage = mTotalPages
        ShowPage(crntPage)
    End Sub

    Private Sub Form1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' A negative delta, the wheel turned toward the user, moves forward a page.
        If e.Delta < 0 Then
            NextPage()
        Else
            PriorPage()
        End If
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Setting Size in the constructor already raises Resize, so rendering waits until
        ' LoadThumbnail has succeeded.
        If mThumbnailLoaded Then
            ShowPage(crntPage)
        End If
    End Sub
End Class

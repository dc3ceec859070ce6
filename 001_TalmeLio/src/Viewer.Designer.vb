Imports DevExpress.XtraEditors
Imports Draderex.Utils

Partial Class Viewer
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'Remove handlers at the earliest possible time.
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If

                RemoveHandler mtxtPageOfPages.PageNumberChanged, _
                    AddressOf mtxtPageOfPages_PageNumberChanged

                RemoveHandler mtxtPageOfPages.EnterOrEscapeKeyPress, _
                    AddressOf mtxtPageOfPages_EnterOrEscapeKeyPress

                RemoveHandler mReportViewPanel.FullScreenMode, AddressOf mReportViewPanel_FullScreenMode

                If Not Me.ParentForm Is Nothing Then
                    RemoveHandler Me.ParentForm.Activated, AddressOf ActivatedEventHandler
                End If

                'Remove subscribers from all Events declared in this class.
                FullScreenModeEvent = Nothing
                SwitchScreensEvent = Nothing
                UpdatePreferencesEvent = Nothing
                OpenReportOnDragDropEvent = Nothing
                PageScaleChangedEvent = Nothing
                PageContinuityChangedEvent = Nothing
                ShowMarginsChangedEvent = Nothing

                'Destroy report if not already destroyed.
                If Not mReport Is Nothing Then
                    If mReport.ReportOpen Then
                        mReport.Close()
                    End If
                    mReport.Dispose()
                    mReport = Nothing
                End If

                'Remove this from list of created Viewers.
                mViewers.Remove(Me)
                If mViewers.Count = 0 Then mCurrentViewer = Nothing

                If Not mTreeView Is Nothing Then
                    mTreeView.Dispose()
                    mTreeView = Nothing
                End If
                If Not mSplitter Is Nothing Then
                    mSplitter.Dispose()
                    mSplitter = Nothing
                End If
                If Not mHScrollBar Is Nothing Then
                    mHScrollBar.Dispose()
                    mHScrollBar = Nothing
                End If
                If Not mVScrollBar Is Nothing Then
                    mVScrollBar.Dispose()
                    mVScrollBar = Nothing
                End If
                If Not milLowerViewPanel Is Nothing Then
                    milLowerViewPanel.Dispose()
                    milLowerViewPanel = Nothing
                End If
                If Not mbtnLastPage Is Nothing Then
                    mbtnLastPage.Dispose()
                    mbtnLastPage = Nothing
                End If
                If Not mbtnNextPage Is Nothing Then
                    mbtnNextPage.Dispose()
                    mbtnNextPage = Nothing
                End If
                If Not mbtnPreviousPage Is Nothing Then
                    mbtnPreviousPage.Dispose()
                    mbtnPreviousPage = Nothing
                End If
                If Not mbtnFirstPage Is Nothing Then
                    mbtnFirstPage.Dispose()
                    mbtnFirstPage = Nothing
                End If
                If Not mtxtPageOfPages Is Nothing Then
                    mtxtPageOfPages.Dispose()
                    mtxtPageOfPages = Nothing
                End If
                If Not mrbSinglePage Is Nothing Then
                    mrbSinglePage.Dispose()
                    mrbSinglePage = Nothing
                End If
                If Not mrbContinuous Is Nothing Then
                    mrbContinuous.Dispose()
                    mrbContinuous = Nothing
                End If
                If Not mtxtPaperSize Is Nothing Then
                    mtxtPaperSize.Dispose()
                    mtxtPaperSize = Nothing
                End If
            End If
        Catch ex As Exception
            If mRunningAsMdiChild Then
                GarreFenDlg.ShowError( _
                    "An error has occurred in Viewer.Dispose.", ex)
            Else
                XtraMessageBox.Show( _
                    "An error has occurred in Viewer.Dispose. - " & ex.Message & _
                        vbCrLf & ex.StackTrace, "Error!", MessageBoxButtons.OK)
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "-=<[ WINFORM DESIGNER COMPONENTARIUM ]>=-"
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mTreeView As System.Windows.Forms.TreeView
    Friend WithEvents mSplitter As System.Windows.Forms.Splitter
    Friend WithEvents mHScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents mVScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents mpnlView As System.Windows.Forms.Panel
    Friend WithEvents milLowerViewPanel As System.Windows.Forms.ImageList
    Friend WithEvents mReportViewPanel As ReportViewPanel
    Friend WithEvents mbtnLastPage As System.Windows.Forms.Button
    Friend WithEvents mbtnNextPage As System.Windows.Forms.Button
    Friend WithEvents mbtnPreviousPage As System.Windows.Forms.Button
    Friend WithEvents mbtnFirstPage As System.Windows.Forms.Button
    Friend WithEvents mtxtPageOfPages As TalmeLio.PageOfPagesTextBox
    Friend WithEvents mrbSinglePage As System.Windows.Forms.RadioButton
    Friend WithEvents mrbContinuous As System.Windows.Forms.RadioButton
    Friend WithEvents mtxtPaperSize As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Viewer))
        Me.mTreeView = New System.Windows.Forms.TreeView()
        Me.mSplitter = New System.Windows.Forms.Splitter()
        Me.mpnlView = New System.Windows.Forms.Panel()
        Me.mHScrollBar = New System.Windows.Forms.HScrollBar()
        Me.mtxtPaperSize = New System.Windows.Forms.TextBox()
        Me.mrbContinuous = New System.Windows.Forms.RadioButton()
        Me.mrbSinglePage = New System.Windows.Forms.RadioButton()
        Me.mtxtPageOfPages = New TalmeLio.PageOfPagesTextBox()
        Me.mbtnFirstPage = New System.Windows.Forms.Button()
        Me.mbtnPreviousPage = New System.Windows.Forms.Button()
        Me.mbtnNextPage = New System.Windows.Forms.Button()
        Me.mbtnLastPage = New System.Windows.Forms.Button()
        Me.mReportViewPanel = New TalmeLio.ReportViewPanel()
        Me.mVScrollBar = New System.Windows.Forms.VScrollBar()
        Me.milLowerViewPanel = New System.Windows.Forms.ImageList(Me.components)
        Me.mpnlView.SuspendLayout()
        Me.SuspendLayout()
        '
        'mTreeView
        '
        Me.mTreeView.BackColor = System.Drawing.SystemColors.Window
        Me.mTreeView.Dock = System.Windows.Forms.DockStyle.Left
        Me.mTreeView.Enabled = False
        Me.mTreeView.Location = New System.Drawing.Point(0, 0)
        Me.mTreeView.Name = "mTreeView"
        Me.mTreeView.Size = New System.Drawing.Size(40, 352)
        Me.mTreeView.TabIndex = 0
        Me.mTreeView.Visible = False
        '
        'mSplitter
        '
        Me.mSplitter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.mSplitter.Enabled = False
        Me.mSplitter.Location = New System.Drawing.Point(40, 0)
        Me.mSplitter.MinExtra = 0
        Me.mSplitter.MinSize = 0
        Me.mSplitter.Name = "mSplitter"
        Me.mSplitter.Size = New System.Drawing.Size(8, 352)
        Me.mSplitter.TabIndex = 1
        Me.mSplitter.TabStop = False
        Me.mSplitter.Visible = False
        '
        'mpnlView
        '
        Me.mpnlView.Controls.Add(Me.mHScrollBar)
        Me.mpnlView.Controls.Add(Me.mtxtPaperSize)
        Me.mpnlView.Controls.Add(Me.mrbContinuous)
        Me.mpnlView.Controls.Add(Me.mrbSinglePage)
        Me.mpnlView.Controls.Add(Me.mtxtPageOfPages)
        Me.mpnlView.Controls.Add(Me.mbtnFirstPage)
        Me.mpnlView.Controls.Add(Me.mbtnPreviousPage)
        Me.mpnlView.Controls.Add(Me.mbtnNextPage)
        Me.mpnlView.Controls.Add(Me.mbtnLastPage)
        Me.mpnlView.Controls.Add(Me.mReportViewPanel)
        Me.mpnlView.Controls.Add(Me.mVScrollBar)
        Me.mpnlView.Location = New System.Drawing.Point(63, 16)
        Me.mpnlView.Name = "mpnlView"
        Me.mpnlView.Size = New System.Drawing.Size(359, 315)
        Me.mpnlView.TabIndex = 5
        '
        'mHScrollBar
        '
        Me.mHScrollBar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mHScrollBar.Location = New System.Drawing.Point(221, 204)
        Me.mHScrollBar.Name = "mHScrollBar"
        Me.mHScrollBar.Size = New System.Drawing.Size(112, 18)
        Me.mHScrollBar.TabIndex = 4
        '
        'mtxtPaperSize
        '
        Me.mtxtPaperSize.BackColor = System.Drawing.SystemColors.Control
        Me.mtxtPaperSize.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtxtPaperSize.Location = New System.Drawing.Point(40, 248)
        Me.mtxtPaperSize.Name = "mtxtPaperSize"
        Me.mtxtPaperSize.ReadOnly = True
        Me.mtxtPaperSize.Size = New System.Drawing.Size(80, 20)
        Me.mtxtPaperSize.TabIndex = 16
        Me.mtxtPaperSize.TabStop = False
        Me.mtxtPaperSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.mtxtPaperSize.WordWrap = False
        '
        'mrbContinuous
        '
        Me.mrbContinuous.Appearance = System.Windows.Forms.Appearance.Button
        Me.mrbContinuous.Image = CType(resources.GetObject("mrbContinuous.Image"), System.Drawing.Image)
        Me.mrbContinuous.Location = New System.Drawing.Point(200, 248)
        Me.mrbContinuous.Name = "mrbContinuous"
        Me.mrbContinuous.Size = New System.Drawing.Size(32, 18)
        Me.mrbContinuous.TabIndex = 12
        '
        'mrbSinglePage
        '
        Me.mrbSinglePage.Appearance = System.Windows.Forms.Appearance.Button
        Me.mrbSinglePage.Image = CType(resources.GetObject("mrbSinglePage.Image"), System.Drawing.Image)
        Me.mrbSinglePage.Location = New System.Drawing.Point(160, 248)
        Me.mrbSinglePage.Name = "mrbSinglePage"
        Me.mrbSinglePage.Size = New System.Drawing.Size(32, 18)
        Me.mrbSinglePage.TabIndex = 11
        '
        'mtxtPageOfPages
        '
        Me.mtxtPageOfPages.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtxtPageOfPages.Location = New System.Drawing.Point(32, 176)
        Me.mtxtPageOfPages.Name = "mtxtPageOfPages"
        Me.mtxtPageOfPages.PageNumber = 0
        Me.mtxtPageOfPages.Size = New System.Drawing.Size(112, 20)
        Me.mtxtPageOfPages.TabIndex = 10
        Me.mtxtPageOfPages.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.mtxtPageOfPages.TotalNumberOfPages = 0
        '
        'mbtnFirstPage
        '
        Me.mbtnFirstPage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mbtnFirstPage.Image = CType(resources.GetObject("mbtnFirstPage.Image"), System.Drawing.Image)
        Me.mbtnFirstPage.Location = New System.Drawing.Point(24, 120)
        Me.mbtnFirstPage.Name = "mbtnFirstPage"
        Me.mbtnFirstPage.Size = New System.Drawing.Size(33, 18)
        Me.mbtnFirstPage.TabIndex = 9
        Me.mbtnFirstPage.TabStop = False
        '
        'mbtnPreviousPage
        '
        Me.mbtnPreviousPage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mbtnPreviousPage.Image = CType(resources.GetObject("mbtnPreviousPage.Image"), System.Drawing.Image)
        Me.mbtnPreviousPage.Location = New System.Drawing.Point(72, 120)
        Me.mbtnPreviousPage.Name = "mbtnPreviousPage"
        Me.mbtnPreviousPage.Size = New System.Drawing.Size(32, 18)
        Me.mbtnPreviousPage.TabIndex = 8
        Me.mbtnPreviousPage.TabStop = False
        '
        'mbtnNextPage
        '
        Me.mbtnNextPage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mbtnNextPage.Image = CType(resources.GetObject("mbtnNextPage.Image"), System.Drawing.Image)
        Me.mbtnNextPage.Location = New System.Drawing.Point(128, 120)
        Me.mbtnNextPage.Name = "mbtnNextPage"
        Me.mbtnNextPage.Size = New System.Drawing.Size(33, 18)
        Me.mbtnNextPage.TabIndex = 7
        Me.mbtnNextPage.TabStop = False
        '
        'mbtnLastPage
        '
        Me.mbtnLastPage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.mbtnLastPage.Image = CType(resources.GetObject("mbtnLastPage.Image"), System.Drawing.Image)
        Me.mbtnLastPage.Location = New System.Drawing.Point(176, 120)
        Me.mbtnLastPage.Name = "mbtnLastPage"
        Me.mbtnLastPage.Size = New System.Drawing.Size(32, 18)
        Me.mbtnLastPage.TabIndex = 6
        Me.mbtnLastPage.TabStop = False
        '
        'mReportViewPanel
        '
        Me.mReportViewPanel.AllowDrop = True
        Me.mReportViewPanel.Location = New System.Drawing.Point(24, 30)
        Me.mReportViewPanel.Name = "mReportViewPanel"
        Me.mReportViewPanel.Size = New System.Drawing.Size(176, 80)
        Me.mReportViewPanel.TabIndex = 0
        Me.mReportViewPanel.TabStop = True
        Me.mReportViewPanel.Viewer = Nothing
        '
        'mVScrollBar
        '
        Me.mVScrollBar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mVScrollBar.Location = New System.Drawing.Point(279, 49)
        Me.mVScrollBar.Name = "mVScrollBar"
        Me.mVScrollBar.Size = New System.Drawing.Size(18, 120)
        Me.mVScrollBar.TabIndex = 5
        '
        'milLowerViewPanel
        '
        Me.milLowerViewPanel.ImageStream = CType(resources.GetObject("milLowerViewPanel.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.milLowerViewPanel.TransparentColor = System.Drawing.Color.Transparent
        Me.milLowerViewPanel.Images.SetKeyName(0, "")
        Me.milLowerViewPanel.Images.SetKeyName(1, "")
        Me.milLowerViewPanel.Images.SetKeyName(2, "")
        Me.milLowerViewPanel.Images.SetKeyName(3, "")
        '
        'Viewer
        '
        Me.Controls.Add(Me.mpnlView)
        Me.Controls.Add(Me.mSplitter)
        Me.Controls.Add(Me.mTreeView)
        Me.Name = "Viewer"
        Me.Size = New System.Drawing.Size(440, 352)
        Me.mpnlView.ResumeLayout(False)
        Me.mpnlView.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class

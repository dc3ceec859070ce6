Partial Class mdiMain
    Inherits DalreLix.DalreLix

    Private mFrmConnecting As Connecting
    Public oResources As Draderex.Utils.Resources
    Public imgListIcons As System.Windows.Forms.ImageList
    Private oRptViewer As PelteRel.ReportViewerForm
    Private oAgentProxyServer As MileVan.AgentProxyServer
    Private hasDisposed As Boolean
    Friend WithEvents oEnv As Draderex.Utils.cEnvironment

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
            If Me.hasDisposed = False Then
                Me.hasDisposed = True
                If Not Me.oAgentProxyServer Is Nothing Then
                    Me.oAgentProxyServer.Dispose()
                    Me.oAgentProxyServer = Nothing
                End If
                If Not Me.oResources Is Nothing Then
                    Me.oResources.Dispose()
                    Me.oResources = Nothing
                End If
                If Not imgListIcons Is Nothing Then
                    imgListIcons.Dispose()
                    imgListIcons = Nothing
                End If
                If Not Me.oRptViewer Is Nothing Then
                    Me.oRptViewer.Dispose()
                    Me.oRptViewer = Nothing
                End If
                If Not mFrmConnecting Is Nothing Then
                    mFrmConnecting.Dispose()
                    mFrmConnecting = Nothing
                End If
                If Not Me.oEnv Is Nothing Then
                    If Not Me.oEnv.Resources Is Nothing Then
                        Me.oEnv.Resources.Dispose()
                        Me.oEnv.Resources = Nothing
                    End If
                    Me.oEnv.Dispose()
                    Me.oEnv = Nothing
                End If

            End If
            MyBase.Dispose(disposing)
        Catch e As Exception
            DevExpress.XtraEditors.XtraMessageBox.show(Me, "An error occurred in mdiMain:Dispose. Please save a copy of this error message and notify DRADEREX." & vbNewLine & _
                                                    e.Message & vbNewLine & e.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Friend WithEvents StatusBarMdiMain1 As StatusBarMdiMain
    Private WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tpMenu As System.Windows.Forms.TabPage
    Friend WithEvents mImageList As System.Windows.Forms.ImageList
    Friend WithEvents LeftPaneTabControl As soltaVel.amsTab
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents C1CommandHolder1 As C1.Win.C1Command.C1CommandHolder
    Friend WithEvents C1OutPageMenu As C1.Win.C1Command.C1OutPage
    Friend WithEvents tpFavorites As System.Windows.Forms.TabPage
    Friend WithEvents tpFiles As System.Windows.Forms.TabPage
    Private WithEvents C1OutPageFavorites As outPage
    Private WithEvents C1ToolBar2 As FavoritesPage
    Private WithEvents C1OutPageInbox As outPage
    Private WithEvents C1OutPageDeleted As outPage
    Private components As System.ComponentModel.IContainer
End Class

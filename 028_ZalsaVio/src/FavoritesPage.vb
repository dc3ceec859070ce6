' Shows one outPage's favorite commands as toolbar links. LoadFavoriteItemsIntoAFavoritesPage
' queries a table by the parent outPage's GUID and builds one link per row, each tied to Command1,
' so Command1 should be set before loading. A right-button MouseDown stores the link under the
' pointer in the shared cl field, or clears it. The context menu's font follows the menu font
' index change event, which is subscribed in the constructor and removed on Disposed. The context
' menu's favorites-update event is passed on as UpdateStartMenuFavoritesMenu.
Option Explicit On 
Imports MileVan
Imports Draderex.Utils
Imports Ams.IMainInterface
Imports Ams.DalraNex

Public Class FavoritesPage

    Public Event UpdateStartMenuFavoritesMenu()
    
    ''' <summary>
    ''' Shared across every instance, so the last right-click on any page wins; it also serves as
    ''' the hit-test loop variable.
    ''' </summary>
    Public Shared cl As draderexCommandLink
    Public Shared FavoritesContainer As SoltaVel.draderexOutlookBar
    Private mDownloaded As Boolean = False
    Dim mCommand1 As C1.Win.C1Command.C1Command
    Private WithEvents mCtxToolbarMenu As ctxToolBar

    Public Property Downloaded() As Boolean
        Get
            Return mDownloaded
        End Get
        Set(ByVal Value As Boolean)
            mDownloaded = Value
        End Set
    End Property

    Public Property Command1() As C1.Win.C1Command.C1Command
        Get
            Return mCommand1
        End Get
        Set(ByVal Value As C1.Win.C1Command.C1Command)
            mCommand1 = Value
        End Set
    End Property

    Public ReadOnly Property CtxToolbarMenu() As ctxToolBar
        Get
            Return mCtxToolbarMenu
        End Get
    End Property

    Public Sub New()
        Try
            mCtxToolbarMenu = New ctxToolBar
            ContextMenuStrip = mCtxToolbarMenu
            Me.AutoSize = True
            Me.ButtonLookVert = C1.Win.C1Command.ButtonLookFlags.Text
            Me.ButtonLayoutVert = CType(1, C1.Win.C1Command.ButtonLayoutEnum)
            Me.ButtonAlign = StringAlignment.Near
            Me.ButtonLookEnforceVert = True
            Me.Dock = DockStyle.Fill
            Me.Movable = False

            AddHandler cUtils.OnMenuFontIndexChange, AddressOf ContextMenuFontChanged
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FavoritesPage:New", ex)
        End Try
    End Sub

    Private Sub ContextMenuFontChanged()
        mCtxToolbarMenu.Font = Common.FontInfoList.Item(cUtils.MenuFontIndex).RegFontNL
    End Sub

    Private Sub FavoritesPage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler cUtils.OnMenuFontIndexChange, AddressOf ContextMenuFontChanged
    End Sub

    Private Sub Favorites_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Try
            Dim hit As Boolean
            ' Expects the page to sit exactly four parents below an amsTab; any other nesting
            ' fails the cast and shows the error.
            Dim tab As SoltaVel.amsTab = CType(Me.Parent.Parent.Parent.Parent, SoltaVel.amsTab)
            tab.Focus()
            If e.Button = Windows.Forms.MouseButtons.Right Then
                For Each cl In CommandLinks
                    ' Only the vertical span is tested, inclusive at both ends: Top 20 and Height
                    ' 18 match Y from 20 to 38, and a Y shared by two adjacent links picks the
                    ' earlier one.
                    If e.Y >= cl.Bounds.Top And e.Y <= cl.Bounds.Top + cl.Bounds.Height Then
                        hit = True
                        Exit For
                    End If
                Next
                ' A loop that finds nothing leaves cl on the last link, so it is reset here.
                If Not hit Then
                    cl = Nothing
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FavoritesPage:MouseDown", ex)
        End Try
    End Sub

    Public Sub LoadFavoriteItemsIntoAFavoritesPage()
        Dim dt As DataTable
        Dim sql$ = ""
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Cleared first so a failed query leaves the page empty rather than stale.
            CommandLinks.Clear()

            Dim op As outPage = CType(Me.Parent, outPage)
            ' Single quotes are doubled to keep the GUID inside the literal; link order follows
            ' MenuOptionIndex.
            sql = "Select CommandText, MenuOption, ModDescription From MuClientOutPageCmnds " & _
                  "Where OutPageID='" & Replace(Convert.ToString(op.OutPageGuid), "'", "''") & "' " & _
                  "Order By MenuOptionIndex Asc"
            dt = MdiMainFrm.oAcntDb.GetDataTable(sql, False)

            Dim s$ = ""
            Dim link As draderexCommandLink
            Dim dr As DataRow
            Try
                If Not dt Is Nothing Then
                    For Each dr In dt.Rows
                        link = New draderexCommandLink
                        ' Rows with a null CommandText produce no link; null MenuOption or
                        ' ModDescription become empty strings through Convert.ToString.
                        If Not TypeOf dr("CommandText") Is DBNull Then
                            s = Convert.ToString(dr("CommandText")).TrimEnd
                            link.Text = s
                            link.TreeNodeTag.MenuOption = Convert.ToString(dr("MenuOption")).TrimEnd
                            link.ToolTipText = link.Text & " (" & link.TreeNodeTag.MenuOption & ")"
                            link.TreeNodeTag.ModDescription = Convert.ToString(dr("ModDescription")).TrimEnd
                            link.Command = mCommand1
                            CommandLinks.Add(link)
                        End If
                    Next
                End If
                ' Set even when the query returned no table, so it marks an attempted load rather
                ' than found rows.
                mDownloaded = True
            Catch ex As Exception
                Throw New System.Exception("Data access error. SQL - " & sql, ex)
            End Try
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred updating the toolbar buttons." & vbCrLf & _
                                   sql, ex)
        Finally
            ' Runs on success and failure, always restoring the cursor set above.
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Not calling the base method discards the base class's mouse-leave behaviour.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        'Do nothing
    End Sub

    Private Sub amsC1ToolBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    Private Sub mCtxToolbarMenu_UpdateStartMenuFavorites() Handles mCtxToolbarMenu.UpdateStartMenuFavorites
        RaiseEvent UpdateStartMenuFavoritesMenu()
    End Sub

End Class

' Screens in tabs and favorites, driven as a user drives the window:
' the menu tree, its node menu, the command bar, the keys of the main window and of a screen, the
' Favorites bar and its page menu. Every menu option of the server stand-in runs the sample screen.
Public Class ScreenTabsTests
    Implements IClassFixture(Of SignedOnClient)

    Private ReadOnly m_Session As ClientSession

    Public Sub New(ByVal client As SignedOnClient)
        m_Session = client.Session
    End Sub

    Private Function Tabs() As Integer
        Return CInt(m_Session.Query("mdiMain.TabView.Documents.Count"))
    End Function

    ''' <summary>Opens a menu option by double-clicking its node and waits for its tab.</summary>
    Private Sub OpenFromTree(ByVal description As String, ByVal menuOption As String)
        Dim before = Tabs()
        m_Session.Probe("open mdiMain.tvMenu " & description)
        ClientSession.WaitFor(Function() Tabs() = before + 1 AndAlso m_Session.Query("mdiMain.ActiveMdiChild.Text") = menuOption, "the tab of " & menuOption)
    End Sub

    ''' <summary>Closes the active screen as a user does (Ctrl+F4) and waits for its ExitRet.</summary>
    Private Sub CloseActiveScreen()
        Dim exits = m_Session.ServerLogCount("received ExitRet")
        Dim before = Tabs() + CInt(m_Session.Query("mdiMain.TabView.FloatDocuments.Count"))
        m_Session.Probe("key draderexFormBase Control+F4")
        ClientSession.WaitFor(Function() m_Session.ServerLogCount("received ExitRet") > exits AndAlso
                                  Tabs() + CInt(m_Session.Query("mdiMain.TabView.FloatDocuments.Count")) = before - 1, "the screen to end")
    End Sub

    <Fact>
    Public Sub EnterOnTheTreeOpensTheScreenAsATabAndOpeningItAgainBringsItForward()
        ' The first Enter on the tree after sign-on opens the option.
        m_Session.Probe("select mdiMain.tvMenu Sample Screen")
        m_Session.Probe("key mdiMain.tvMenu Return")
        ClientSession.WaitFor(Function() Tabs() = 1, "the screen's tab")
        Assert.Equal("SY.SAMPLE", m_Session.Query("mdiMain.TabView.Documents(0).Caption"))
        Assert.Equal("draderexFormBase", m_Session.Query("mdiMain.ActiveMdiChild").Split(","c)(0).Split("."c).Last())
        ClientSession.WaitFor(Function() m_Session.ServerLogged("received FormFileRet|0|"), "the screen module to load")

        ' An option already open is brought forward, not requested again.
        OpenFromTree("Invoice Entry", "AR.INVENT")
        m_Session.Probe("open mdiMain.tvMenu Sample Screen")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.ActiveMdiChild.Text") = "SY.SAMPLE", "the screen to come forward")
        Assert.Equal(2, Tabs())
        Assert.Equal(1, m_Session.ServerLogCount("menu option SY.SAMPLE starts"))
        CloseActiveScreen()
        CloseActiveScreen()
        Assert.DoesNotContain("Exception", m_Session.ClientLog())
    End Sub

    <Fact>
    Public Sub FunctionKeyOfTheMainWindowReachesTheScreenAndClosingTheTabEndsTheOption()
        OpenFromTree("Part Inquiry", "IN.PARTINQ")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.mCrntClientForServerProcess.MenuOption") = "IN.PARTINQ", "the option to be current")
        m_Session.Probe("key mdiMain F6")
        ClientSession.WaitFor(Function() m_Session.ServerLogged("|FKEY6|"), "F6 in a ScreenRet")
        CloseActiveScreen()
        Assert.Equal("0", m_Session.Query("mdiMain.mcolClientForServerProcesss.Count"))
    End Sub

    <Fact>
    Public Sub ScreenGoesFullScreenFloatsAndDocks()
        OpenFromTree("Customer Maintenance", "AR.CUSTMNT")
        ' Ctrl+L: full screen, the tab floated over the whole screen; again: back in its tab.
        m_Session.Probe("key draderexFormBase Control+L")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.TabView.FloatDocuments.Count") = "1", "full screen")
        Assert.Equal("None", m_Session.Query("draderexFormBase.FormBorderStyle"))
        Assert.Equal(m_Session.Query("draderexFormBase.Bounds"), "{X=0,Y=0,Width=1280,Height=1024}")
        m_Session.Probe("key draderexFormBase Control+L")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.TabView.FloatDocuments.Count") = "0", "the end of full screen")
        Assert.Equal("mdiMain", m_Session.Query("draderexFormBase.MdiParent").Split(","c)(0).Split("."c).Last())

        ' Ctrl+Shift+L: the screen floats as a window of its own; again: it docks.
        m_Session.Probe("key draderexFormBase Control+Shift+L")
        ClientSession.WaitFor(Function() m_Session.Query("draderexFormBase.MdiParent") = "null", "the screen to float")
        Assert.Equal("0", m_Session.Query("mdiMain.TabView.Documents.Count"))
        m_Session.Probe("key draderexFormBase Control+Shift+L")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.TabView.Documents.Count") = "1", "the screen to dock")

        ' F11 in the main window: the main window full screen and back.
        m_Session.Probe("key mdiMain F11")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.FormBorderStyle") = "None", "the main window's full screen")
        m_Session.Probe("key mdiMain F11")
        ClientSession.WaitFor(Function() m_Session.Query("mdiMain.FormBorderStyle") = "Sizable", "the main window's end of full screen")
        CloseActiveScreen()
    End Sub

    <Fact>
    Public Sub GridHeadingClickGetsTheRowsSortedByTheServerAndLeavesTheScreenUsable()
        OpenFromTree("Aged Trial Balance", "AR.AGING")
        Dim screen = "mdiMain.CrntClientForServerProcess.DraderexFormPropertyExtention"
        Dim panel = screen & ".Form.PanelCtl.Controls"
        Dim fields = screen & ".FieldAndGridsByPosition"
        Dim named = Function(list As String, name As String) list & "(" & Enumerable.Range(0, CInt(m_Session.Query(list & ".Count"))).First(Function(c) m_Session.Query(list & "(" & c & ").Name") = name) & ")"
        Dim grid = named(fields, "GRID_1"), customerNumber = named(fields, "CUSTNO")
        Dim orders = Function() String.Join(",", m_Session.Probe("rows " & grid & " ORDER").Split(New String() {" | "}, StringSplitOptions.None))
        ' The screen unlocks before its read of the server's answer ends; a sort asked for before that end is dropped.
        Dim usable = Function() m_Session.Query(screen & ".ScreenIsLocked") = "False" AndAlso m_Session.Query(customerNumber & ".Enabled") = "True" AndAlso
                                m_Session.Query("mdiMain.CrntClientForServerProcess.mControlThatCausedSendToServer") = "null"
        m_Session.SetText(customerNumber, "1001")
        m_Session.Click(named(panel, "FKEY0"))
        ClientSession.WaitFor(Function() orders().StartsWith("SO01001,SO01002,") AndAlso usable(), "customer 1001's orders")

        ' A click on the Date heading: the server sends the orders by date; again: the other way.
        Dim dateCol = Enumerable.Range(0, CInt(m_Session.Query(grid & ".Cols.Count"))).First(Function(c) m_Session.Query(grid & ".Cols(" & c & ").Name") = "DATE")
        Dim heading = (CInt(m_Session.Query(grid & ".Cols(" & dateCol & ").Left")) + CInt(m_Session.Query(grid & ".Cols(" & dateCol & ").Width")) \ 2) & " " & (CInt(m_Session.Query(grid & ".Rows(0).Height")) \ 2)
        Dim byDate = {12, 24, 1, 13, 25, 2, 14, 3, 15, 4, 16, 5, 17, 6, 18, 7, 19, 8, 20, 9, 21, 10, 22, 11, 23}.Select(Function(n) "SO01" & n.ToString("000")).ToList()
        m_Session.Probe("mouse " & grid & " " & heading)
        ClientSession.WaitFor(Function() orders() = String.Join(",", byDate) AndAlso usable(), "the orders by date")
        byDate.Reverse()
        m_Session.Probe("mouse " & grid & " " & heading)
        ClientSession.WaitFor(Function() orders() = String.Join(",", byDate) AndAlso usable(), "the orders by date, latest first")
        CloseActiveScreen()
    End Sub

    <Fact>
    Public Sub PlusOptionOnTheCommandBarStartsASecondInstance()
        OpenFromTree("Sales by Customer", "AR.SALES")
        m_Session.TypeCommand("+AR.SALES")
        ClientSession.WaitFor(Function() Tabs() = 2 AndAlso Not m_Session.FormOpen("SpinnerForm"), "the second instance")
        Assert.Equal(2, m_Session.ServerLogCount("menu option AR.SALES starts"))
        Assert.Equal("AR.SALES", m_Session.Query("mdiMain.TabView.Documents(0).Caption"))
        Assert.Equal("AR.SALES", m_Session.Query("mdiMain.TabView.Documents(1).Caption"))
        CloseActiveScreen()
        CloseActiveScreen()
    End Sub

End Class

Public Class FavoritesTests

    ''' <summary>Right-clicks the caption of the Favorites page with this text and picks an item of
    ''' the page menu (0 Add Page, 1 Delete Page, 2 Rename Page).</summary>
    Private Shared Sub PageMenu(ByVal s As ClientSession, ByVal pageText As String, ByVal item As Integer)
        s.Probe("mouse mdiMain.AmsFavorites " & CaptionCentre(s, PageIndex(s, pageText)))
        s.Probe("menu mdiMain.AmsFavorites " & CaptionCentre(s, PageIndex(s, pageText)) & " " & item)
    End Sub

    Private Shared Function PageIndex(ByVal s As ClientSession, ByVal pageText As String) As Integer
        Dim count = CInt(s.Query("mdiMain.AmsFavorites.Pages.Count"))
        For i = 0 To count - 1
            If s.Query("mdiMain.AmsFavorites.Pages(" & i & ").Text") = pageText Then Return i
        Next
        Return -1
    End Function

    Private Shared Function CaptionCentre(ByVal s As ClientSession, ByVal index As Integer) As String
        Return Centre(s.Query("mdiMain.AmsFavorites.Pages(" & index & ").CaptionBounds"))
    End Function

    ''' <summary>"x y" of the middle of a rectangle given as {X=..,Y=..,Width=..,Height=..}.</summary>
    Private Shared Function Centre(ByVal rectangle As String) As String
        Dim v = rectangle.Trim("{"c, "}"c).Split(","c).Select(Function(p) CInt(p.Split("="c)(1))).ToArray()
        Return (v(0) + v(2) \ 2) & " " & (v(1) + v(3) \ 2)
    End Function

    Private Shared Sub AnswerInputBox(ByVal s As ClientSession, ByVal text As String)
        s.WaitForForm("draderexInputBox")
        s.SetText("draderexInputBox.txtAnswer", text)
        s.Click("draderexInputBox.cmdOK")
        ClientSession.WaitFor(Function() Not s.FormOpen("draderexInputBox"), "the input box to close")
    End Sub

    Private Shared Sub ShowFavoritesTab(ByVal s As ClientSession)
        s.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 1")
        ClientSession.WaitFor(Function() s.Query("mdiMain.mOutLookPagesLoaded") = "True", "the Favorites pages")
    End Sub

    ''' <summary>Add to Favorites from the menu tree's node menu, onto this page; first a new page of
    ''' the name refused is asked for, if one is given.</summary>
    Private Shared Sub AddFavorite(ByVal s As ClientSession, ByVal description As String, ByVal page As String, Optional ByVal refused As String = Nothing)
        s.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 0")
        s.Probe("select mdiMain.tvMenu " & description)
        s.Probe("menu mdiMain.tvMenu " & Centre(s.Query("mdiMain.tvMenu.SelectedNode.Bounds")) & " 7")
        s.WaitForForm("FileMaint")
        If refused IsNot Nothing Then
            s.Click("FileMaint.cmdNewPage")
            s.WaitForForm("Form")
            s.Probe("set Form.Controls(0).Text " & refused)
            s.Click("Form.AcceptButton")
            s.AnswerMessageBox(0)
        End If
        s.Probe("set FileMaint.AmsListBox1.SelectedIndex " & PageIndex(s, page))
        s.Click("FileMaint.cmdContinue")
        ClientSession.WaitFor(Function() Not s.FormOpen("FileMaint"), "the page choice to close")
    End Sub

    <Fact>
    Public Sub FavoriteAddedFromTheTreeRunsAndItsPagesAreKeptForTheNextSignOn()
        Dim stamp = DateTime.Now.ToString("HHmmssfff")
        Dim page = "Tabs " & stamp, renamed = "Daily " & stamp, dropped = "Gone " & stamp
        Using s As New ClientSession()
            s.SignOn()
            ShowFavoritesTab(s)

            ' Two pages added from the page menu, one renamed, one deleted.
            PageMenu(s, "My Favorites", 0)
            AnswerInputBox(s, page)
            ClientSession.WaitFor(Function() PageIndex(s, page) >= 0, "the new page")
            PageMenu(s, "My Favorites", 0)
            AnswerInputBox(s, dropped)
            ClientSession.WaitFor(Function() PageIndex(s, dropped) >= 0, "the second page")

            ' Add to Favorites from the menu tree's node menu, onto the new page.
            AddFavorite(s, "Part Inquiry", page)
            Dim links = "mdiMain.AmsFavorites.Pages(" & PageIndex(s, page) & ").Controls(0).CommandLinks"
            ClientSession.WaitFor(Function() s.Query(links & ".Count") = "1", "the favorite on its page")
            Assert.Equal("Part Inquiry", s.Query(links & "(0).Text"))

            ' Run from it: the page shown, its link clicked.
            s.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 1")
            s.Probe("mouse mdiMain.AmsFavorites " & CaptionCentre(s, PageIndex(s, page)))
            s.Probe("mouse mdiMain.AmsFavorites.SelectedPage.Controls(0) " & Centre(s.Query(links & "(0).Bounds")))
            ClientSession.WaitFor(Function() s.Query("mdiMain.ActiveMdiChild.Text") = "IN.PARTINQ", "the favorite's screen")

            ' A second favorite, deleted from its own menu (right-click on it: Delete, then Yes). A new
            ' page named as a listed one in other letters is refused on the way, and not made.
            AddFavorite(s, "Invoice Entry", page, page.ToLower())
            ClientSession.WaitFor(Function() s.Query(links & ".Count") = "2", "the second favorite")
            s.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 1")
            s.Probe("menu mdiMain.AmsFavorites.SelectedPage.Controls(0) " & Centre(s.Query(links & "(1).Bounds")) & " 1")
            s.AnswerMessageBox(0)
            ClientSession.WaitFor(Function() s.Query(links & ".Count") = "1", "the favorite to be deleted")
            Assert.Equal("Part Inquiry", s.Query(links & "(0).Text"))
            Assert.True(PageIndex(s, page.ToLower()) < 0, "A page of the refused name was made.")

            ' A third, copied onto the page from My Favorites (its menu: Copy to Page), goes after the others.
            AddFavorite(s, "Customer Maintenance", page)
            AddFavorite(s, "Sales by Customer", "My Favorites")
            s.Probe("set mdiMain.LeftPaneTabControl.SelectedIndex 1")
            s.Probe("mouse mdiMain.AmsFavorites " & CaptionCentre(s, PageIndex(s, "My Favorites")))
            Dim mine = "mdiMain.AmsFavorites.SelectedPage.Controls(0).CommandLinks"
            Dim sales = Enumerable.Range(0, CInt(s.Query(mine & ".Count"))).First(Function(i) s.Query(mine & "(" & i & ").Text") = "Sales by Customer")
            s.Probe("menu mdiMain.AmsFavorites.SelectedPage.Controls(0) " & Centre(s.Query(mine & "(" & sales & ").Bounds")) & " 2")
            s.WaitForForm("CommandLinkMaint")
            Dim target = Enumerable.Range(0, CInt(s.Query("CommandLinkMaint.AmsListBox1.Items.Count"))).First(Function(i) s.Query("CommandLinkMaint.AmsListBox1.Items(" & i & ")") = page)
            s.Probe("set CommandLinkMaint.AmsListBox1.SelectedIndex " & target)
            s.Click("CommandLinkMaint.cmdOK")
            ClientSession.WaitFor(Function() s.Query(links & ".Count") = "3", "the copied favorite")

            PageMenu(s, page, 2)
            AnswerInputBox(s, renamed)
            ClientSession.WaitFor(Function() PageIndex(s, renamed) >= 0, "the renamed page")
            PageMenu(s, dropped, 1)
            s.AnswerMessageBox(0)
            ClientSession.WaitFor(Function() PageIndex(s, dropped) < 0, "the page to be deleted")
            Assert.DoesNotContain("Exception", s.ClientLog())
            s.Click("mdiMain.tsmiFileExit")
            Assert.True(s.ClientEnded(30000))

            ' The next sign-on shows the pages as they were left, with the three favorites in order.
            s.StartClient(ClientSession.SignOnArguments())
            s.WaitSignedOn()
            ShowFavoritesTab(s)
            Assert.True(PageIndex(s, renamed) >= 0)
            Assert.True(PageIndex(s, page) < 0)
            Assert.True(PageIndex(s, dropped) < 0)
            s.Probe("mouse mdiMain.AmsFavorites " & CaptionCentre(s, PageIndex(s, renamed)))
            links = "mdiMain.AmsFavorites.Pages(" & PageIndex(s, renamed) & ").Controls(0).CommandLinks"
            ClientSession.WaitFor(Function() s.Query(links & ".Count") = "3", "the favorites after the sign-on")
            Assert.Equal("IN.PARTINQ", s.Query(links & "(0).TreeNodeTag.MenuOption"))
            Assert.Equal("AR.SALES", s.Query(links & "(2).TreeNodeTag.MenuOption"))
            PageMenu(s, renamed, 1)
            s.AnswerMessageBox(0)
            ClientSession.WaitFor(Function() PageIndex(s, renamed) < 0, "the test's page to be deleted")
        End Using
    End Sub

End Class

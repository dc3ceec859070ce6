Imports Database.Tests
Imports Draderex.Utils
Imports SoltaVel
Imports Xunit

''' <summary>
''' Grid layouts: frozen columns set from the grid's menu and a named layout saved and loaded
''' through modGridSettingsManager, kept in the company database (MuClientGridSettings/Columns).
''' </summary>
<Collection(CompanyDatabase.Name)>
Public Class GridLayoutTests

    Private ReadOnly m_Server As SampleServer

    Public Sub New(ByVal server As SampleServer)
        m_Server = server
        CompanyDatabase.OpenSession(server)
    End Sub

    Private Shared Function MenuItem(ByVal g As draderexGrid, ByVal text As String) As ToolStripMenuItem
        Return g.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = text)
    End Function

    ''' <summary>A right mouse button press on the cell, as WinForms delivers it to the grid.</summary>
    Private Shared Sub RightClick(ByVal g As draderexGrid, ByVal row As Integer, ByVal col As Integer)
        Dim r = g.GetCellRect(row, col)
        Dim e As New MouseEventArgs(MouseButtons.Right, 1, r.X + 2, r.Y + 2, 0)
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {e})
    End Sub

    Private Shared Function NewScreenGrid(ByVal f As ScreenForm) As draderexGrid
        Dim g = f.Add(New draderexGrid With {.Size = New Size(500, 200)}, 10, 10)
        g.mFormFileNameForSavingLayout = "AR.CUSTLST"
        g.mScreenNameForSavingLayout = "MAIN"
        Return g
    End Function

    <Fact>
    Public Sub FrozenColumnsAndANamedLayoutAreKeptInTheDatabase_AndComeBackOnTheNextScreen()
        Using db = m_Server.OpenCompanyDb(SampleServer.DbPassword)
            db.ExecuteNonQuery("Delete From MuClientGridSettings Where UserID='ADMIN' And MenuOption='AR.CUSTLST'")
        End Using
        Using f As New ScreenForm
            Dim g = NewScreenGrid(f)
            f.Show()
            DefineGrid(g, {"CUSTCD", "CUSTOMER", "CITY"}, {"Code", "Customer", "City"}, loadLayout:=True)
            g.AddServerDataToGrid(PutRows("A1", {"1001", "Acme Supply", "Fresno"}, {"1002", "Bayside Foods", "Albany"}), New cUtils)
            ' The server then opens the grid to the user (the host's field attributes).
            g.mServerHasEnabledGrid = True

            RightClick(g, 1, 2)
            MenuItem(g, "Freeze Columns/Rows").PerformClick()
            Assert.Equal(2, g.Cols.Frozen)

            ' Save Grid Layout... under a name the user types.
            ModalDialogs.Answer(Sub(dlg)
                                    ModalDialogs.Find(Of TextBox)(dlg, "txtDesc").Text = "Wide"
                                    dlg.AcceptButton.PerformClick()
                                End Sub, Sub() MenuItem(g, "Save Grid Layout...").PerformClick())
            modGridSettingsManager.FlushCacheToDb()
        End Using

        ' The next session reads the layouts from the database.
        modGridSettingsManager.Init()
        Using f As New ScreenForm
            Dim g = NewScreenGrid(f)
            f.Show()
            DefineGrid(g, {"CUSTCD", "CUSTOMER", "CITY"}, {"Code", "Customer", "City"}, loadLayout:=True)
            Assert.Equal(2, g.Cols.Frozen)

            g.Cols.Frozen = 0
            Dim names As List(Of String) = Nothing
            ModalDialogs.Answer(Sub(dlg)
                                    Dim list = ModalDialogs.Find(Of ListBox)(dlg, "lbSettings")
                                    names = list.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
                                    list.SelectedItem = "Wide"
                                    dlg.AcceptButton.PerformClick()
                                End Sub, Sub() MenuItem(g, "Load Grid Layout...").PerformClick())
            Assert.Equal({"Wide"}, names.ToArray())
            Assert.Equal(2, g.Cols.Frozen)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class

Imports SoltaVel
Imports Xunit

''' <summary>
''' A screen holding one of each SoltaVel control opens without an error dialog.
''' </summary>
Public Class AllControlsTests

    <Fact>
    Public Sub FormWithOneOfEachControl_OpensWithoutErrorDialog()
        Using f As New ScreenForm
            Dim y As Integer = 5
            Dim place = Sub(c As Control)
                            f.Add(c, 5, y)
                            y += Math.Max(c.Height, 20) + 4
                        End Sub
            place(New draderexTextBox)
            place(New draderexDateBox)
            place(New DRADEREXNumeric)
            place(New draderexDropDown)
            place(New DRADEREXChoice)
            place(New amsCheckbox)
            place(New draderexLookupTextBox)
            place(New amsSelectWizardTextBox)
            place(New draderexWizardTextBox)
            place(New amsServerLookup)
            place(New amsUpDown)
            place(New AmsMultiLineTextBox)
            place(New amsRichTextBox)
            place(New draderexLabel)
            place(New draderexButton)
            place(New draderexMessageLabel)
            place(New draderexLine)
            place(New amsBox)
            place(New draderexProgressBar)
            place(New draderexLinkLabel)
            place(New draderexListBox)
            place(New draderexListView)
            Dim x As Integer = 320
            y = 5
            place = Sub(c As Control)
                        f.Add(c, x, y)
                        y += Math.Max(c.Height, 20) + 4
                    End Sub
            place(New draderexGrid With {.Size = New Size(300, 120)})
            place(New AMSImage With {.Size = New Size(100, 80)})
            place(New AMSImageAcquisition)
            place(New lanviLio)
            place(New DRADEREXChart With {.Size = New Size(200, 120)})
            place(New draderexKeyboardIcon)
            place(New draderexTabEx)
            place(New amsTab)
            place(New draderexTreeViewCtl)
            place(New ProgressBarLooping)
            place(New RoundButton)
            place(New GlassButton)
            place(New draderexOutlookBar With {.Size = New Size(200, 100)})
            place(New amsKeyboardControl With {.Size = New Size(300, 100)})
            place(New draderexWebBrowser With {.Size = New Size(200, 60)})
            place(New amsScrollBar)
            place(New amsToolStrip)
            place(New draderexMenuStrip)
            f.Show()
            Dim errors = ScreenForm.ErrorDialogs()
            Assert.Empty(errors)
            Assert.True(f.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TabExSpreadAcrossAControlNarrowerThanATab_KeepsItsTabsVisible()
        Using f As New ScreenForm
            Dim tabs = f.Add(New draderexTabEx With {.Width = 40}, 5, 5)
            tabs.AutoSizeTabPageMode = draderexTabEx.AutoSizeTabMode.TabControl
            f.Show()
            Assert.NotEmpty(tabs.Controls)
            For Each tp As Control In tabs.Controls
                Assert.Equal(tabs.ClientSize.Width, tp.Width)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TabExUpOnATabOfTheTopRow_KeepsThatTabSelected()
        Using f As New ScreenForm
            ' The three sample tabs, 65 wide: two on the top row, the third on the row below.
            Dim tabs = f.Add(New draderexTabEx With {.Size = New Size(140, 60), .Position = draderexTabEx.TabControlPosition.Below}, 5, 5)
            f.Show()
            Dim pages = tabs.Controls.Cast(Of draderexTabPage)().ToList()
            Assert.True(pages(2).Top > pages(0).Top)
            pages(0).PerformClick()
            GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pages(0), {New KeyEventArgs(Keys.Up)})
            Assert.True(tabs.GetSelectedTabPage(pages(0)))
        End Using
    End Sub

    <Fact>
    Public Sub ToolStripBelowAnotherControl_FindsTheButtonUnderTheMouse_PastASeparator()
        Using f As New ScreenForm
            ' As the main form's user defined toolbar: not docked, placed below the menu.
            Dim ts = f.Add(New amsToolStrip With {.Dock = DockStyle.None, .AutoSize = False, .Size = New Size(200, 25)}, 5, 40)
            ts.Items.Add(New ToolStripSeparator)
            Dim btn As New ToolStripButton With {.Text = "Go", .Tag = "GO"}
            ts.Items.Add(btn)
            f.Show()
            ' The strip keeps the last mouse position in its own client coordinates.
            ts.MouseEvntArgs = New MouseEventArgs(MouseButtons.Right, 1, btn.Bounds.X + 2, 3, 0)
            Assert.Same(btn, ts.FindToolbarButton())
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub ScalerPlusOnTwoParentsOfDifferentSizes_ScalesEachByItsOwnGrowth()
        Using f As New ScreenForm
            Dim small = f.Add(New Panel With {.Size = New Size(200, 100)}, 5, 5)
            Dim big = f.Add(New Panel With {.Size = New Size(400, 300)}, 5, 120)
            Dim a As New Panel With {.Location = New Point(20, 10), .Size = New Size(50, 20)}
            Dim b As New Panel With {.Location = New Point(20, 10), .Size = New Size(50, 20)}
            small.Controls.Add(a)
            big.Controls.Add(b)
            Dim occA As New ControlScalerPlus.OriginalControlConfiguration(a, small)
            Dim occB As New ControlScalerPlus.OriginalControlConfiguration(b, big)
            small.Size = New Size(400, 200)
            big.Size = New Size(600, 300)
            occA.Scale()
            occB.Scale()
            Assert.Equal(New Rectangle(40, 20, 100, 40), a.Bounds)
            Assert.Equal(New Rectangle(30, 10, 75, 20), b.Bounds)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class

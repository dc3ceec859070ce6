Imports SoltaVel
Imports Xunit

''' <summary>
''' The chart field drawn from the definition strings the server sets, and the on-screen
''' touch keyboard shown from its icon and hidden again.
''' </summary>
Public Class ChartAndKeyboardTests

    <Fact>
    Public Sub Chart_TakesItsTypeTitlesSeriesAndLabelsFromTheDefinitionStrings()
        Using f As New ScreenForm
            Dim chart = f.Add(New DRADEREXChart With {.Size = New Size(400, 250)}, 10, 10)
            f.Show()
            ' ChartDef: version, menu bar, tool bar, gallery (2 = bars), title, border, X title ...
            ' field 17 the Y title, 28 the number of series, 29 the number of values.
            Dim def(36) As String
            def(0) = "1" : def(1) = "N" : def(2) = "N" : def(3) = "2" : def(4) = "Sales by region"
            def(6) = "Month" : def(17) = "Dollars" : def(28) = "2" : def(29) = "3"
            chart.ChartDef = String.Join(vbTab, def)
            ' SeriesDef: six reserved fields, then per series its index, title, colour and values.
            chart.SeriesDef = String.Join(vbTab, {"", "", "", "", "", "",
                                                  "1", "North", "255;0;0", "10", "20", "30",
                                                  "2", "South", "0;0;255", "5", "15", "25"})
            ' Axis labels: six reserved fields, colour, angle, then one label a value.
            chart.XAxisLabels = String.Join(vbTab, {"", "", "", "", "", "", "0;0;0", "0", "Jan", "Feb", "Mar"})

            Assert.Equal(ChartFX.WinForms.Gallery.Bar, chart.Gallery)
            Assert.Equal("Sales by region", chart.Titles(0).Text)
            Assert.Equal("Dollars", chart.AxisY.Title.Text)
            Assert.Equal(2, chart.Data.Series)
            Assert.Equal(3, chart.Data.Points)
            Assert.Equal(20.0, chart.Data.Y(0, 1))
            Assert.Equal(25.0, chart.Data.Y(1, 2))
            Assert.Equal("South", chart.Series(1).Text)
            Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), chart.Series(1).Color.ToArgb())
            Assert.Equal("Mar", chart.AxisX.Labels(2))
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub Chart_ReadsDefinitionFieldsPaddedWithSpaces()
        Using f As New ScreenForm
            Dim chart = f.Add(New DRADEREXChart With {.Size = New Size(400, 250)}, 10, 10)
            f.Show()
            ' Field 30 shows the series legend, field 35 docks it.
            Dim def(36) As String
            def(0) = "1" : def(3) = "2" : def(28) = "1" : def(29) = "2"
            def(30) = "Y " : def(35) = " Bottom"
            chart.ChartDef = String.Join(vbTab, def)
            Assert.True(chart.LegendBox.Visible)
            Assert.Equal(ChartFX.WinForms.DockArea.Bottom, chart.LegendBox.Dock)
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

    <Fact>
    Public Sub KeyboardIcon_ShowsTheTouchKeyboard_AndHidesItAgain()
        Using f As New ScreenForm
            Dim icon = f.Add(New draderexKeyboardIcon With {.Size = New Size(32, 32)}, 10, 10)
            f.Show()
            icon.ShowKeyboard()
            Assert.True(icon.KeyboardActive)
            Dim keyboard As Form = Application.OpenForms.Cast(Of Form).Single(Function(o) o.GetType().Namespace.StartsWith("DevComponents"))
            Assert.True(keyboard.Visible)
            Assert.NotEmpty(ScreenForm.Descendants(Of DevComponents.DotNetBar.Keyboard.KeyboardControl)(keyboard))

            icon.HideKeyboard()
            Assert.False(icon.KeyboardActive)
            Assert.True(ScreenForm.WaitFor(Function() Not keyboard.Visible))
            Assert.Empty(ScreenForm.ErrorDialogs())
        End Using
    End Sub

End Class

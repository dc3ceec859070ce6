Imports BelvaDor
Imports Xunit

''' <summary>
''' BelvaDor's font table (one DRADEREX01 font set per listed point size, measured) and the
''' panel table built from it (82 columns wide, 464 pixels high at the base font, both scaled by
''' the screen's DPI), from which GetBestPanelSize takes the largest panel that fits a client
''' area.
''' </summary>
<Collection("ErrorDialog")>
Public Class BelvaDorTests

    <Fact>
    Public Sub FontAndPanelTables_GiveMeasuredSizesAndTheLargestPanelThatFits()
        ErrorDialogTests.UseMainForm()
        Assert.True(Common.BuildFonts("DRADEREX01", "Microsoft Sans Serif"))
        Assert.Equal(70, Common.arrFontInfo.Length)
        Assert.Equal(40.0F, Common.arrFontInfo(0).regFont.SizeInPoints)
        Assert.Equal("DRADEREX01", Common.arrFontInfo(0).regFont.Name)
        Assert.True(Common.arrFontInfo(0).boldFont.Bold)
        Assert.Equal(10.0F, Common.arrFontInfo(48).regFont.SizeInPoints)

        Dim dpi As Double = Draderex.Utils.cUtils.GetDpiDiff()
        Dim expected = Function(i As Integer) New Size(
            CInt(Math.Round(Common.arrFontInfo(i).stringSize82.Width + dpi)),
            CInt(Math.Round(464 * (Common.arrFontInfo(i).oneCharSize.Height / Common.draderexFontCharSize.Height * dpi))))

        ' Room for everything: the first (largest) panel.
        Dim best = Common.GetBestPanelSize(100000, 100000)
        Assert.Equal(0, best.FontIndex)
        Assert.Equal(expected(0), best.Size)

        ' Exactly the 10-point panel: the first panel in the table that fits, and no larger one.
        Dim tenPoint As Size = expected(48)
        best = Common.GetBestPanelSize(tenPoint.Width, tenPoint.Height)
        Assert.Equal(expected(best.FontIndex), best.Size)
        Assert.True(best.PanelWidth <= tenPoint.Width AndAlso best.PanelHeight <= tenPoint.Height)
        For i As Integer = 0 To best.FontIndex - 1
            Assert.True(expected(i).Width > tenPoint.Width OrElse expected(i).Height > tenPoint.Height)
        Next
        Assert.InRange(best.FontIndex, 1, 48)

        ' Nothing fits: the last (smallest) panel.
        best = Common.GetBestPanelSize(1, 1)
        Assert.Equal(Common.arrFontInfo.Length - 1, best.FontIndex)

        Assert.False(ErrorDialogTests.WaitFor(Function() Application.OpenForms.OfType(Of Draderex.Utils.GarreFenFrm)().Any(Function(f) f.Visible), 500), "an error was shown")
    End Sub

End Class

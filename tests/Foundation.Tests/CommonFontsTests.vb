Imports Draderex.Utils
Imports Xunit

''' <summary>
''' The client refuses to start unless Common.BuildFonts finds the DRADEREX01 font under that name
''' in at least ten distinct heights (the legacy screen font table).
''' </summary>
<Collection("ErrorDialog")>
Public Class CommonFontsTests

    <Fact>
    Public Sub BuildFonts_FindsDraderex01InTenOrMoreHeightsLargestFirst()
        ErrorDialogTests.UseMainForm()
        If Common.FontInfoList.Count = 0 Then Assert.True(Common.BuildFonts())
        Dim legacy = Common.FontInfoList.Cast(Of Common.FontInfo)().Where(Function(f) f.RegFontL.Name = "DRADEREX01").ToList()
        Assert.True(legacy.Count >= 10)
        For i As Integer = 1 To legacy.Count - 1
            Assert.True(legacy(i).CharSizeL.Height < legacy(i - 1).CharSizeL.Height)
        Next
    End Sub

End Class

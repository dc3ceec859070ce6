Imports System.IO
Imports Draderex.Utils
Imports Xunit

''' <summary>
''' ByteConv reads back the shorts that ShortToBytes writes, and Resources keeps the icons it
''' loads from the client's icon assembly usable.
''' </summary>
<Collection("ErrorDialog")>
Public Class UtilsTests

    <Fact>
    Public Sub BytesToShort_ReadsANegativeShortInEitherByteOrder()
        ErrorDialogTests.UseMainForm()
        Dim conv As New ByteConv() With {.ByteArray = {&HFE, &HD4}}
        Assert.Equal(-300S, conv.BytesToShort())
        Assert.Equal(-300S, conv.BytesToShort(conv.ShortToBytes(-300), 0))
        Assert.Equal(2, conv.ByteIdx)
    End Sub

    <Fact>
    Public Sub LoadImageListIcons_LeavesEveryStoredIconUsable()
        ErrorDialogTests.UseMainForm()
        Using res As New Draderex.Utils.Resources(), list As New ImageList()
            res.LoadImageListIcons(list, Path.Combine(Application.StartupPath, "amsicons.dll"))
            Assert.True(res.Icons.Count > 1)
            Assert.All(res.Icons.Cast(Of Draderex.Utils.Resources.IconInfo)(), Sub(i) i.IconImage.ToBitmap().Dispose())
        End Using
    End Sub

End Class

Imports System.IO
Imports Draderex.Utils
Imports Xunit

''' <summary>
''' ByteConv reads back the shorts that ShortToBytes writes.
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

End Class

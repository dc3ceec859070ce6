Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>SwipeOrScanCustomerID.exe, the card reader / scanner wait window.</summary>
Public Class SwipeOrScanTests

    Private Shared ReadOnly ScanPath As String = Path.Combine(Directory.GetCurrentDirectory(), "ScanData.Txt")

    Private Shared Function Start() As ProgramRunner
        File.WriteAllText(ScanPath, "left from an earlier run")
        Return New ProgramRunner(GetType(SwipeOrScanCustomerID.SwipeOrScanCustomerID).Assembly)
    End Function

    ''' <summary>
    ''' Types the characters into the window in one quick burst, as the reader's keyboard wedge does:
    ''' the form previews every key (KeyPreview), so each one reaches its KeyPress handler.
    ''' </summary>
    Private Shared Sub Burst(ByVal f As Form, ByVal keys As String)
        ProgramRunner.OnUI(f, Sub()
                                  For Each c As Char In keys
                                      ProgramRunner.Raise(f, "OnKeyPress", New KeyPressEventArgs(c))
                                  Next
                              End Sub)
    End Sub

    <Fact>
    Public Sub ShortBurstIsIgnoredLongBurstIsWritten()
        Dim run As ProgramRunner = Start()
        Dim f As Form = run.WaitForForm(Of SwipeOrScanCustomerID.SwipeOrScanCustomerID)()
        Assert.False(File.Exists(ScanPath))

        Burst(f, "HAND TYPED")
        Thread.Sleep(400)
        Assert.False(run.Ended(0))
        Assert.False(File.Exists(ScanPath))

        Dim card As String = "%B4111111111111111^CUSTOMER/ID^2612?"
        Burst(f, card)
        Assert.True(run.Ended(10000))
        Assert.Equal(card, File.ReadAllText(ScanPath))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub EscOrCancelClosesWithoutWriting(ByVal esc As Boolean)
        Dim run As ProgramRunner = Start()
        Dim f As Form = run.WaitForForm(Of SwipeOrScanCustomerID.SwipeOrScanCustomerID)()
        Burst(f, "%B41111111111111111111111111111111")
        ProgramRunner.OnUI(f, Sub()
                                  If esc Then
                                      ProgramRunner.Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Escape))
                                  Else
                                      ProgramRunner.Find(Of Button)(f, "cmdCancel").PerformClick()
                                  End If
                              End Sub)
        Assert.True(run.Ended(10000))
        Assert.False(File.Exists(ScanPath))
    End Sub
End Class

Imports System.Threading
Imports Draderex.Utils
Imports SoltaVel

''' <summary>
''' A screen as a screen DLL lays one out: a form whose panel holds the buffer controls and an OK
''' key that has the focus when it opens, with a main form for the error dialog to open over
''' (GarreFenDlg marshals to it, as to mdiMain, which has built the font tables first).
''' </summary>
Friend Class ScreenForm
    Inherits Form

    Private Shared sMain As Form

    Public ReadOnly Panel As New draderexPanel
    Public ReadOnly OkButton As New Button With {.Text = "OK", .TabIndex = 0, .Dock = DockStyle.Bottom}

    Public Sub New()
        UseMainForm()
        Text = "Screen"
        ShowInTaskbar = False
        Size = New Size(900, 700)
        Panel.Dock = DockStyle.Fill
        Panel.TabIndex = 1
        Controls.Add(Panel)
        Controls.Add(OkButton)
        ActiveControl = OkButton
    End Sub

    ''' <summary>Adds ctl to the panel at (x, y) and returns it.</summary>
    Public Function Add(Of T As Control)(ByVal ctl As T, ByVal x As Integer, ByVal y As Integer) As T
        ctl.Location = New Point(x, y)
        Panel.Controls.Add(ctl)
        Return ctl
    End Function

    Friend Shared Sub UseMainForm()
        If sMain Is Nothing OrElse sMain.IsDisposed Then
            sMain = New Form With {.Text = "Main", .ShowInTaskbar = False, .Size = New Size(300, 200)}
            sMain.Show()
        End If
        cUtils.MdiMainForm = sMain
        If Common.FontInfoList.Count = 0 Then Common.BuildFonts()
        ' Sign-on gives the session its environment settings (mdiMain ProcessServersSignOnCommand).
        If cEnvironment.currentEnvironmentSettings Is Nothing Then cEnvironment.currentEnvironmentSettings = New cEnvironment
    End Sub

    ''' <summary>The controls of type T anywhere under parent.</summary>
    Friend Shared Function Descendants(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(Descendants(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Pumps messages until condition holds or the time is up.</summary>
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 5000) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            If condition() Then Return True
            Thread.Sleep(10)
        Loop While sw.ElapsedMilliseconds < milliseconds
        Return condition()
    End Function

    ''' <summary>Pumps messages for a moment and returns the texts of the error dialogs that opened (and closes them).</summary>
    Friend Shared Function ErrorDialogs() As List(Of String)
        WaitFor(Function() False, 300)
        Dim found As New List(Of String)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "GarreFenFrm" Then
                found.Add(String.Join(" | ", Descendants(Of Control)(f).Select(Function(c) c.Text).Where(Function(t) t.Length > 0)))
                Console.WriteLine("Error dialog: " & found.Last())
                f.Close()
            End If
        Next
        Return found
    End Function
End Class

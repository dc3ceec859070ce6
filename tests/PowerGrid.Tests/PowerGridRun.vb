Imports System.Runtime.InteropServices
Imports System.Threading
Imports C1.Win.C1FlexGrid

''' <summary>
''' Test helper: PowerGrid.exe started in this process as a user starts it, "PowerGrid.exe file.csv".
''' frmPowerGrid reads its file from the process's command line, so the command line is set to that
''' (through the Mono runtime's own call for it) while the program's Main runs on a thread of its
''' own; Dispose closes the window and puts the test runner's command line back.
''' </summary>
Friend NotInheritable Class PowerGridRun
    Implements IDisposable

    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPStr)> ByVal argv() As String) As Integer
    End Function

    Private ReadOnly mSavedArgs() As String = Environment.GetCommandLineArgs()
    Private ReadOnly mThread As Thread
    Public ReadOnly Form As PowerGrid.frmPowerGrid
    Public ReadOnly Grid As SoltaVel.PowerGrid

    Public Sub New(ByVal csvFile As String)
        Dim program As Reflection.Assembly = GetType(SoltaVel.PowerGrid).Assembly
        Dim args() As String = {program.Location, csvFile}
        mono_runtime_set_main_args(args.Length, args)
        mThread = New Thread(Sub() program.EntryPoint.Invoke(Nothing, New Object() {New String() {csvFile}}))
        mThread.SetApartmentState(ApartmentState.STA)
        mThread.IsBackground = True
        mThread.Start()
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Form Is Nothing AndAlso sw.ElapsedMilliseconds < 20000
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If TypeOf f Is PowerGrid.frmPowerGrid AndAlso f.IsHandleCreated AndAlso f.Visible Then Form = DirectCast(f, PowerGrid.frmPowerGrid)
            Next
            Thread.Sleep(50)
        End While
        If Form Is Nothing Then Throw New TimeoutException("PowerGrid's window did not show")
        ' Returns once the program's thread is idle again, so the form's Load has run.
        Form.Invoke(New Action(Sub() Return))
        Grid = DirectCast(Form.Controls.Find("DraderexGridCtl2", True)(0), SoltaVel.PowerGrid)
    End Sub

    ''' <summary>Runs work on the program's thread, as its menus run.</summary>
    Public Sub OnUI(ByVal work As Action)
        Form.Invoke(work)
    End Sub

    ''' <summary>A menu item of the form, by its name.</summary>
    Public Function Menu(ByVal name As String) As MenuItem
        Return DirectCast(Form.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form), MenuItem)
    End Function

    ''' <summary>Selects whole columns, as a click on their headings does.</summary>
    Public Sub SelectColumns(ByVal col1 As Integer, ByVal col2 As Integer)
        Grid.Select(Grid.Rows.Fixed, col1, Grid.Rows.Count - 1, col2)
    End Sub

    ''' <summary>The shown rows (headings first) as their shown cells joined by "|".</summary>
    Public Function Shown() As String()
        Dim lines As New List(Of String)
        For r As Integer = 0 To Grid.Rows.Count - 1
            If Not Grid.Rows(r).Visible Then Continue For
            Dim cells As New List(Of String)
            For c As Integer = Grid.Cols.Fixed To Grid.Cols.Count - 1
                If Grid.Cols(c).Visible Then cells.Add(Convert.ToString(Grid(r, c)))
            Next
            lines.Add(String.Join("|", cells))
        Next
        Return lines.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not Form.IsDisposed Then Form.Invoke(New Action(Sub() Form.Close()))
            mThread.Join(10000)
        Finally
            mono_runtime_set_main_args(mSavedArgs.Length, mSavedArgs)
        End Try
    End Sub
End Class

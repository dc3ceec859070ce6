Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs a program of bin/ in this process as its exe start does: its own Main, with the arguments a
''' user gives, on a thread of its own that runs the program's message loop. The test then finds the
''' program's forms and works them on that thread.
''' </summary>
Friend Class ProgramRunner
    Private ReadOnly mThread As Thread
    Private mError As Exception

    Public Sub New(ByVal program As Assembly, ByVal ParamArray args() As String)
        mThread = New Thread(Sub()
                                 Try
                                     program.EntryPoint.Invoke(Nothing, New Object() {args})
                                 Catch ex As Exception
                                     mError = ex
                                 End Try
                             End Sub)
        mThread.SetApartmentState(ApartmentState.STA)
        mThread.IsBackground = True
        mThread.Start()
    End Sub

    ''' <summary>Waits for the program to end by itself; throws what its Main threw.</summary>
    Public Function Ended(ByVal timeoutMs As Integer) As Boolean
        Dim done As Boolean = mThread.Join(timeoutMs)
        If mError IsNot Nothing Then Throw New Exception("The program failed", mError)
        Return done
    End Function

    ''' <summary>Waits until a visible form of type T is open and returns it.</summary>
    Public Function WaitForForm(Of T As Form)(Optional ByVal timeoutMs As Integer = 15000) As T
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < timeoutMs
            If mError IsNot Nothing Then Throw New Exception("The program failed", mError)
            Try
                For Each f As Form In Application.OpenForms
                    If TypeOf f Is T AndAlso f.IsHandleCreated AndAlso f.Visible Then
                        ' Returns once the program's thread is idle again, so its Load and Shown have run.
                        f.Invoke(New Action(Sub() Return))
                        Return DirectCast(f, T)
                    End If
                Next
            Catch ex As InvalidOperationException
                ' The list changed while it was read: look again.
            End Try
            Thread.Sleep(50)
        Loop
        Throw New TimeoutException("No " & GetType(T).Name & " form was shown")
    End Function

    ''' <summary>Runs work on the program's thread, as its own events run.</summary>
    Public Shared Sub OnUI(ByVal f As Control, ByVal work As Action)
        f.Invoke(work)
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal f As Control, ByVal name As String) As T
        Return DirectCast(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Raises a control's own event the way the window system does, through its On... method.</summary>
    Public Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
                                   New Type() {e.GetType()}, Nothing).Invoke(c, New Object() {e})
    End Sub
End Class

''' <summary>
''' What the install tests share. Draderex.exe, FixZalsaVioInstallation.exe and FenriLor.exe stop at
''' their install checks on this machine, so the tests call, by reflection, what their starts do after
''' those checks, with the Windows commands they run answered by the stand-ins in bin/Windows.
''' </summary>
Friend Module Behind

    Public ReadOnly Bin As String = Application.StartupPath

    Public Function Member(ByVal type As Type, ByVal name As String) As MemberInfo
        Return type.GetMember(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance)(0)
    End Function

    Public Sub SetField(ByVal type As Type, ByVal target As Object, ByVal name As String, ByVal value As Object)
        DirectCast(Member(type, name), FieldInfo).SetValue(target, value)
    End Sub

    ''' <summary>The value of a field or property (a designer's WithEvents control is a property).</summary>
    Public Function GetField(ByVal type As Type, ByVal target As Object, ByVal name As String) As Object
        Dim m As MemberInfo = Member(type, name)
        Return If(TypeOf m Is PropertyInfo, DirectCast(m, PropertyInfo).GetValue(target), DirectCast(m, FieldInfo).GetValue(target))
    End Function

    ''' <summary>Calls a member as the program itself does; what it throws comes out unwrapped.</summary>
    Public Function CallMember(ByVal type As Type, ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Try
            Return DirectCast(Member(type, name), MethodInfo).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Sets environment variables for the run (Nothing removes one) and puts the Windows commands'
    ''' stand-ins on the PATH; Dispose restores what was there.
    ''' </summary>
    Public Function WindowsEnvironment(ByVal ParamArray nameValues() As String) As IDisposable
        Dim windows As String = Path.Combine(Bin, "Windows")
        Dim all As New List(Of String)(nameValues)
        all.AddRange({"PATH", Path.Combine(windows, "System32") & ":" & windows & ":" & Environment.GetEnvironmentVariable("PATH")})
        Dim saved As New Dictionary(Of String, String)
        For i As Integer = 0 To all.Count - 1 Step 2
            If Not saved.ContainsKey(all(i)) Then saved(all(i)) = Environment.GetEnvironmentVariable(all(i))
            Environment.SetEnvironmentVariable(all(i), all(i + 1))
        Next
        Return New Restorer(Sub()
                                For Each kv In saved
                                    Environment.SetEnvironmentVariable(kv.Key, kv.Value)
                                Next
                            End Sub)
    End Function

    ''' <summary>A fresh folder under the temp folder.</summary>
    Public Function NewFolder(ByVal name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), name & "-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>The files the regsvr32 stand-in holds as registered in the list it was given.</summary>
    Public Function Registered(ByVal list As String) As String()
        Return If(File.Exists(list), File.ReadAllLines(list), New String() {})
    End Function

    Private Const CobolKey As String = "Software\Fujitsu\Cobol"

    ''' <summary>
    ''' The COBOL run-time's version as the launcher and the setup read it (RTS_CurrentVersion under
    ''' HKEY_LOCAL_MACHINE\Software\Fujitsu\Cobol), or Nothing. The key is closed at once: Mono keeps
    ''' the values of an open key, and the run-time's installer writes them from its own process.
    ''' </summary>
    Public Function CobolRunTime() As Object
        Using cobol As RegistryKey = Registry.LocalMachine.OpenSubKey(CobolKey)
            Return cobol?.GetValue("RTS_CurrentVersion")
        End Using
    End Function

    ''' <summary>Takes the COBOL run-time away for a run; Dispose puts back what was there.</summary>
    Public Function NoCobolRunTime() As IDisposable
        Dim hadFujitsu As Boolean = Registry.LocalMachine.OpenSubKey("Software\Fujitsu") IsNot Nothing
        Dim was As Object = CobolRunTime()
        Registry.LocalMachine.DeleteSubKeyTree(CobolKey, False)
        Return New Restorer(Sub()
                                If Not hadFujitsu Then
                                    Registry.LocalMachine.DeleteSubKeyTree("Software\Fujitsu", False)
                                ElseIf was Is Nothing Then
                                    Registry.LocalMachine.DeleteSubKeyTree(CobolKey, False)
                                Else
                                    Using cobol As RegistryKey = Registry.LocalMachine.CreateSubKey(CobolKey)
                                        cobol.SetValue("RTS_CurrentVersion", was)
                                    End Using
                                End If
                            End Sub)
    End Function

    ''' <summary>
    ''' The file associations that FixZalsaVioInstallation.cmd sets under HKEY_CLASSES_ROOT; Dispose
    ''' removes those that were not there before. Each key is closed after a look (see CobolRunTime):
    ''' the command interpreter's stand-in writes them from its own process.
    ''' </summary>
    Public Function FileAssociations() As IDisposable
        Dim keys As String() = {".ARF", "DRADEREX Report", ".YAC", "Draderex Cube File", ".ZCD", "Draderex Cube View File", ".DraderexCNF", ".AmsCNF", "Draderex Connection File"}
        Dim fresh As String() = keys.Where(Function(k) ClassValue(k) Is Nothing).ToArray()
        Return New Restorer(Sub()
                                For Each key As String In fresh
                                    Registry.ClassesRoot.DeleteSubKeyTree(key, False)
                                Next
                            End Sub)
    End Function

    Private Function ClassValue(ByVal name As String) As Object
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(name)
            Return key?.GetValue("")
        End Using
    End Function

    ''' <summary>Checks that reports and connection files open with the programs of the client folder.</summary>
    Public Sub AssertAssociatedWith(ByVal client As String)
        Assert.Equal("DRADEREX Report", ClassValue(".ARF"))
        Assert.Equal("""" & client & "/BelreLin.exe"" ""%1""", ClassValue("DRADEREX Report\shell\open\command"))
        Assert.Equal("Draderex Connection File", ClassValue(".DraderexCNF"))
        Assert.Equal("""" & client & "/Draderex.exe"" ""%1""", ClassValue("Draderex Connection File\shell\open\command"))
    End Sub

    Private NotInheritable Class Restorer
        Implements IDisposable
        Private ReadOnly mUndo As Action
        Public Sub New(ByVal undo As Action)
            mUndo = undo
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            mUndo()
        End Sub
    End Class

End Module

''' <summary>
''' Plays the user at the windows the code opens while a test runs on this thread: at every timer
''' tick and every message the thread handles (also inside Application.DoEvents), each shown form is
''' noted (type and caption) and a modal one is given to Answer; one it does not answer (returns
''' False) is closed, so an unexpected message ends the wait and the test sees it.
''' </summary>
Friend NotInheritable Class User
    Implements IDisposable, IMessageFilter

    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly mAnswer As Func(Of Form, Boolean)
    Private ReadOnly mTimer As New Timer With {.Interval = 100}
    Private ReadOnly mAnswered As New HashSet(Of Form)
    Private mLooking As Boolean

    Public Sub New(ByVal answer As Func(Of Form, Boolean))
        mAnswer = answer
        AddHandler mTimer.Tick, AddressOf Look
        mTimer.Start()
        Application.AddMessageFilter(Me)
    End Sub

    Private Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Look(Nothing, EventArgs.Empty)
        Return False
    End Function

    Private Sub Look(ByVal sender As Object, ByVal e As EventArgs)
        If mLooking Then Return
        mLooking = True
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If Not f.Visible Then Continue For
                Dim seenAs As String = f.GetType().Name & ": " & f.Text
                If Not Seen.Contains(seenAs) Then Seen.Add(seenAs)
                If Not f.Modal OrElse Not f.Enabled OrElse mAnswered.Contains(f) Then Continue For
                mAnswered.Add(f)
                If Not mAnswer(f) Then f.Close()
            Next
        Finally
            mLooking = False
        End Try
    End Sub

    Public Shared Sub Click(ByVal f As Form, ByVal controlName As String)
        DirectCast(f.Controls.Find(controlName, True)(0), Button).PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Application.RemoveMessageFilter(Me)
        mTimer.Dispose()
    End Sub
End Class

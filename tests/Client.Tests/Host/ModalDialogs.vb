' Test helper (not part of the product): stands in for what Windows does when a modal dialog ends,
' which Mono's WinForms leaves undone for a dialog ended by Hide().
' On Windows, ShowDialog disables the program's other windows for the dialog's modal loop only and
' enables them again when the loop ends, however the dialog ended. Mono's Form.ShowDialog sets
' Enabled = False on every open form and sets it back only in OnFormClosed, which it does not raise
' for a dialog ended by Hide() whose closing is cancelled (PrintScreen hides itself to be reused) or
' whose DialogResult is None (PrintScreenGetArea). Those forms then stayed disabled: the main window
' after Print Screen, and Print Screen itself after Select Area, so that its next ShowDialog failed
' ("Forms that are not enabled cannot be displayed as a modal dialog").
' When a dialog's modal loop ends Mono destroys its window; the forms that dialog disabled and did
' not enable again are enabled then.
' On Windows a timer whose Tick handler runs a modal loop (mdiMain's session timer shows the lock
' dialog from its tick and starts itself again so that the auto log-off counts down meanwhile) still
' gets its WM_TIMER in that loop. Mono's WinForms marks a timer busy for its whole Tick handler and
' fires no tick of it until the handler returns; when the window's thread is idle while a modal
' dialog shows, the busy mark of the open forms' timers is cleared.
' On Windows a message loop also ends once its form's window is gone (the auto log-off disposes the
' lock dialog from a tick within the dialog's loop; Application.Exit then destroys the main window).
' Mono's loop waits for a WM_QUIT, which is lost when it is posted to the window just destroyed, so
' the client never left the lock dialog's loop and File > Exit left it running; when the window's
' thread is idle in a loop whose form has no window, the loop is ended as for a form that closes.
Friend Module ModalDialogs

    Private ReadOnly s_Watched As New HashSet(Of Form)
    Private ReadOnly s_DisabledByShowDialog As FieldInfo = GetType(Form).GetField("disabled_by_showdialog", BindingFlags.NonPublic Or BindingFlags.Instance)
    Private ReadOnly s_TimerBusy As FieldInfo = GetType(System.Windows.Forms.Timer).GetField("Busy", BindingFlags.NonPublic Or BindingFlags.Instance)
    Private ReadOnly s_LoopThread As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Application+MWFThread")
    Private ReadOnly s_Closing As FieldInfo = GetType(Form).GetField("closing", BindingFlags.NonPublic Or BindingFlags.Instance)

    Public Sub Watch()
        If s_DisabledByShowDialog IsNot Nothing Then AddHandler Application.Idle, AddressOf OnIdle
    End Sub

    ''' <summary>Watches each form that shows (a dialog shows for its whole modal loop), and enables
    ''' again what a watched dialog that has ended left disabled.</summary>
    Private Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
        For Each shown In Application.OpenForms.Cast(Of Form)().ToList()
            If s_Watched.Add(shown) Then
                AddHandler shown.HandleDestroyed, AddressOf OnHandleDestroyed
                AddHandler shown.Disposed, Sub() s_Watched.Remove(shown)
            End If
        Next
        For Each dialog In s_Watched.ToList()
            OnHandleDestroyed(dialog, EventArgs.Empty)
        Next
        EndLoopOfDestroyedForm()
        If s_TimerBusy Is Nothing OrElse Not s_Watched.Any(Function(f) f.Modal) Then Return
        For Each owner In s_Watched
            For Each field In TimerFields(owner.GetType())
                Dim timer = field.GetValue(owner)
                If timer IsNot Nothing Then s_TimerBusy.SetValue(timer, False)
            Next
        Next
    End Sub

    Private ReadOnly s_TimerFields As New Dictionary(Of Type, List(Of FieldInfo))

    ''' <summary>The timer fields of a form class and of its bases up to Form.</summary>
    Private Function TimerFields(ByVal formType As Type) As List(Of FieldInfo)
        Dim found As List(Of FieldInfo) = Nothing
        If s_TimerFields.TryGetValue(formType, found) Then Return found
        found = New List(Of FieldInfo)
        Dim t = formType
        While t IsNot GetType(Form)
            found.AddRange(t.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly).Where(Function(f) f.FieldType Is GetType(System.Windows.Forms.Timer)))
            t = t.BaseType
        End While
        s_TimerFields(formType) = found
        Return found
    End Function

    ''' <summary>Ends the loop the thread runs when that loop's form has lost its window: a form of
    ''' the host's own, never shown and marked closing, takes its place, and the message posted to it
    ''' has the loop look at its form again and end as for a form that closes.</summary>
    Private Sub EndLoopOfDestroyedForm()
        Dim context = LoopContext()
        If context Is Nothing OrElse context.MainForm Is Nothing OrElse context.MainForm.IsHandleCreated Then Return
        Dim standIn As New Form
        s_Closing.SetValue(standIn, True)
        context.MainForm = standIn
        If standIn.Handle <> IntPtr.Zero Then standIn.BeginInvoke(New MethodInvoker(Sub() standIn.Text = ""))
    End Sub

    ''' <summary>The context of the innermost message loop the window's thread runs: its form is the dialog
    ''' whose loop runs on after the dialog has closed, until the messages queued before have gone.</summary>
    Public Function LoopContext() As ApplicationContext
        Dim current = s_LoopThread.GetProperty("Current", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).GetValue(Nothing, Nothing)
        Return DirectCast(current.GetType().GetProperty("Context", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(current, Nothing), ApplicationContext)
    End Function

    Private Sub OnHandleDestroyed(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog = DirectCast(sender, Form)
        ' A window recreated while its dialog shows is no end of the dialog.
        If dialog.Modal OrElse dialog.Visible Then Return
        Dim disabled = DirectCast(s_DisabledByShowDialog.GetValue(dialog), ArrayList)
        For Each other As Form In disabled
            If Not other.IsDisposed Then other.Enabled = True
        Next
        disabled.Clear()
    End Sub

End Module

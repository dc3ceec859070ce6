' Test helper (not part of the product): the probe commands Client Host takes on standard input, run
' on the window's thread. A path names an open form by its type (the newest one) and then members,
' fields or properties of any access, e.g. "mdiMain.StatusBarMdiMain1.AmsCompany"; "Name(2)"
' reads the default indexer of Name.
'   forms                 the visible forms and the dialogs whose modal loop runs on (a dialog closed or
'                         hidden ends its loop once the messages queued before go): "Type:Text" joined by " | "
'   get <path>            the value's text
'   set <path> <text>     sets a field or property (the text converted to its type)
'   click <path>          PerformClick on a button or menu item, without waiting for it
'   call <path>           calls a method without arguments, without waiting for it
'   key <path> <keys>     raises KeyDown and KeyUp on a control (Keys names joined by "+")
'   nodes <path>          a tree view's nodes, depth first, "/"-indented, joined by " | "
'   log                   the client's log file (GarreFenDlg.LogFileName)
'   select <path> <text>  selects the first node of a tree view whose text holds the text
'   open <path> <text>    selects that node and double-clicks it, without waiting
'   static <Type.Field> <text>  sets a shared field of a client type, e.g. ZalsaVio.modMain.traceApp
'   mouse <path> <x> <y>  a left click (mouse down and up) at that point of a control, without waiting
'   menu <path> <x> <y> <item>  a right mouse down there, the control's context menu shown there
'                         and its item of that index clicked while it shows, without waiting
'   popup <path> <row>    clicks, then right-clicks that row of a grid and opens its context menu
'                         there (as the window system does: mouse down, up, WM_CONTEXTMENU); the
'                         enabled items' texts joined by " | "; "popup <path> at <y>": at that
'                         height of any control
'   rows <path> <cols>    a grid's data rows: the named columns' values (names joined by ",")
'                         joined by ",", the rows joined by " | "
'   raise <path> <event>  raises Click, DragDrop <file>, MouseDown|MouseMove|MouseUp <x> <y> or a
'                         ToolBar's ButtonClick <button tag> on a control, without waiting
Friend Module ClientProbe

    Private Const AnyMember As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.FlattenHierarchy

    Public Sub Serve()
        Dim line = Console.In.ReadLine()
        While line IsNot Nothing
            Dim reply As String
            Try
                reply = "= " & Run(line.Trim())
            Catch ex As Exception
                While ex.InnerException IsNot Nothing AndAlso TypeOf ex Is TargetInvocationException
                    ex = ex.InnerException
                End While
                reply = "! " & ex.GetType().Name & ": " & ex.Message.Replace(vbCr, " ").Replace(vbLf, " ")
            End Try
            Console.Out.WriteLine(reply)
            Console.Out.Flush()
            line = Console.In.ReadLine()
        End While
    End Sub

    Private Function Run(ByVal line As String) As String
        Dim parts = line.Split(New Char() {" "c}, 3)
        If parts(0) = "log" Then Return Draderex.Utils.GarreFenDlg.LogFileName
        If parts(0) = "static" Then
            Dim dot = parts(1).LastIndexOf("."c)
            Dim owner = AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType(parts(1).Substring(0, dot))).First(Function(t) t IsNot Nothing)
            Dim field = owner.GetField(parts(1).Substring(dot + 1), AnyMember)
            field.SetValue(Nothing, Convert.ChangeType(parts(2), field.FieldType))
            Return "done"
        End If
        Dim ui = UiForm()
        If ui Is Nothing Then Throw New InvalidOperationException("No window is open yet.")
        Select Case parts(0)
            Case "forms"
                Return CStr(ui.Invoke(New Func(Of String)(
                    Function()
                        ' A dialog that has closed leaves the open forms while its loop runs on.
                        Dim shown = Application.OpenForms.Cast(Of Form)().ToList()
                        Dim looping = ModalDialogs.LoopContext()
                        If looping IsNot Nothing AndAlso looping.MainForm IsNot Nothing AndAlso Not shown.Contains(looping.MainForm) Then shown.Add(looping.MainForm)
                        Return String.Join(" | ", shown.Where(Function(f) f.Visible OrElse f.Modal).Select(Function(f) f.GetType().Name & ":" & f.Text))
                    End Function)))
            Case "get"
                Return CStr(ui.Invoke(New Func(Of String)(Function() Text(Resolve(parts(1))))))
            Case "set"
                ui.Invoke(New Action(Sub() Assign(parts(1), If(parts.Length > 2, parts(2), ""))))
                Return "done"
            Case "click"
                ui.BeginInvoke(New Action(Sub() CallByName(Resolve(parts(1)), "PerformClick", CallType.Method)))
                Return "posted"
            Case "call"
                Dim dot = parts(1).LastIndexOf("."c)
                ui.BeginInvoke(New Action(Sub() Invoke(Resolve(parts(1).Substring(0, dot)), parts(1).Substring(dot + 1))))
                Return "posted"
            Case "key"
                Dim keys As Keys = Keys.None
                For Each name In parts(2).Split("+"c)
                    keys = keys Or CType([Enum].Parse(GetType(Keys), name, True), Keys)
                Next
                ui.BeginInvoke(New Action(Sub()
                                              Dim target = Resolve(parts(1))
                                              Invoke(target, "OnKeyDown", New KeyEventArgs(keys))
                                              Invoke(target, "OnKeyUp", New KeyEventArgs(keys))
                                          End Sub))
                Return "posted"
            Case "select"
                Return CStr(ui.Invoke(New Func(Of String)(
                    Function()
                        Dim tree = DirectCast(Resolve(parts(1)), TreeView)
                        tree.SelectedNode = FindNode(tree.Nodes, parts(2))
                        Return Text(tree.SelectedNode)
                    End Function)))
            Case "open"
                ui.BeginInvoke(New Action(Sub()
                                              Dim tree = DirectCast(Resolve(parts(1)), TreeView)
                                              tree.SelectedNode = FindNode(tree.Nodes, parts(2))
                                              Invoke(tree, "OnNodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(tree.SelectedNode, MouseButtons.Left, 2, 0, 0))
                                          End Sub))
                Return "posted"
            Case "mouse", "menu"
                Dim xy = parts(2).Split(" "c).Select(Function(v) Integer.Parse(v)).ToArray()
                ui.BeginInvoke(New Action(Sub()
                                              Dim target = DirectCast(Resolve(parts(1)), Control)
                                              If parts(0) = "menu" Then
                                                  Invoke(target, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, xy(0), xy(1), 0))
                                                  ' As Mono's WinForms opens a context menu on a right click.
                                                  Invoke(target.ContextMenuStrip, "SetSourceControl", target)
                                                  target.ContextMenuStrip.Show(target, xy(0), xy(1))
                                                  target.ContextMenuStrip.Items(xy(2)).PerformClick()
                                              Else
                                                  Invoke(target, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, xy(0), xy(1), 0))
                                                  Invoke(target, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, xy(0), xy(1), 0))
                                              End If
                                          End Sub))
                Return "posted"
            Case "popup"
                Dim words = parts(2).Split(" "c)
                Return CStr(ui.Invoke(New Func(Of String)(
                    Function()
                        Dim grid = DirectCast(Resolve(parts(1)), Control)
                        Dim at As New Point(grid.ClientSize.Width \ 2, 0)
                        If words(0) = "at" Then
                            at.Y = CInt(words(1))
                        Else
                            ' As a user would: the row scrolled into view first, then clicked where it
                            ' shows (a row's Top counts from the first row, so a row below the view or
                            ' a scrolled grid got the click on another row or on none).
                            Dim cell = DirectCast(CallByName(grid, "GetCellRect", CallType.Method, CInt(words(0)), CInt(CallByName(CallByName(grid, "Cols", CallType.Get), "Fixed", CallType.Get))), Rectangle)
                            at.Y = cell.Top + 2
                            ' In the row's first shown cell (the fixed column is narrower).
                            at.X = 30
                            ' A click on the row first: it alone is selected.
                            Invoke(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0))
                            Invoke(grid, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0))
                        End If
                        Invoke(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
                        Invoke(grid, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
                        ' The window system's WM_CONTEXTMENU at that point opens the control's menu.
                        Dim screen = grid.PointToScreen(at)
                        Invoke(grid, "WndProc", Message.Create(grid.Handle, &H7B, grid.Handle, New IntPtr((screen.Y << 16) Or (screen.X And &HFFFF))))
                        Return String.Join(" | ", grid.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Where(Function(i) i.Visible AndAlso i.Enabled AndAlso i.Text.Length > 0).Select(Function(i) i.Text))
                    End Function)))
            Case "rows"
                Return CStr(ui.Invoke(New Func(Of String)(
                    Function()
                        Dim grid As Object = Resolve(parts(1))
                        Dim names = parts(2).Split(","c)
                        Dim found As New List(Of String)
                        For r = CInt(grid.Rows.Fixed) To CInt(grid.Rows.Count) - 1
                            Dim cells As New List(Of String)
                            For Each name In names
                                Dim c = -1
                                For i = 0 To CInt(grid.Cols.Count) - 1
                                    If CStr(grid.Cols(i).Name) = name Then c = i
                                Next
                                cells.Add(Text(If(c < 0, "", grid(r, c))).Trim())
                            Next
                            found.Add(String.Join(",", cells))
                        Next
                        Return String.Join(" | ", found)
                    End Function)))
            Case "raise"
                ' raise <path> Click | DragDrop <file> | MouseDown/MouseMove/MouseUp <x> <y> | ButtonClick <tag>
                Dim args = If(parts.Length > 2, parts(2), "").Split(New Char() {" "c}, 2)
                ui.BeginInvoke(New Action(Sub()
                                              Dim target = Resolve(parts(1))
                                              Select Case args(0)
                                                  Case "Click"
                                                      Invoke(target, "OnClick", EventArgs.Empty)
                                                  Case "DragDrop"
                                                      Dim data As New DataObject(DataFormats.FileDrop, New String() {args(1)})
                                                      Dim drag As New DragEventArgs(data, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                                                      Invoke(target, "OnDragEnter", drag)
                                                      Invoke(target, "OnDragDrop", drag)
                                                  Case "ButtonClick"
                                                      Dim button = DirectCast(target, ToolBar).Buttons.Cast(Of ToolBarButton)().First(Function(b) CStr(b.Tag) = args(1))
                                                      Invoke(target, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
                                                  Case Else
                                                      Dim xy = args(1).Split(" "c)
                                                      Invoke(target, "On" & args(0), New MouseEventArgs(MouseButtons.Left, 1, CInt(xy(0)), CInt(xy(1)), 0))
                                              End Select
                                          End Sub))
                Return "posted"
            Case "nodes"
                Return CStr(ui.Invoke(New Func(Of String)(
                    Function()
                        Dim found As New List(Of String)
                        AddNodes(DirectCast(Resolve(parts(1)), TreeView).Nodes, "", found)
                        Return String.Join(" | ", found)
                    End Function)))
        End Select
        Throw New ArgumentException("Unknown command " & parts(0))
    End Function

    ''' <summary>A form whose thread runs the commands: the first one with a window.</summary>
    Private Function UiForm() As Form
        Try
            Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.IsHandleCreated)
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    Private Function Text(ByVal value As Object) As String
        If value Is Nothing Then Return "null"
        Return value.ToString()
    End Function

    Private Function FindNode(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each node As TreeNode In nodes
            If node.Text.Contains(text) Then Return node
            Dim found = FindNode(node.Nodes, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Sub AddNodes(
ByVal nodes As TreeNodeCollection, ByVal indent As String, ByVal found As List(Of String))
        For Each node As TreeNode In nodes
            found.Add(indent & node.Text)
            AddNodes(node.Nodes, indent & "/", found)
        Next
    End Sub

    Private Function Resolve(ByVal path As String) As Object
        Dim names = path.Split("."c)
        Dim current As Object = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.GetType().Name = names(0))
        If current Is Nothing Then Throw New InvalidOperationException("No open " & names(0) & ".")
        For i = 1 To names.Length - 1
            current = Member(current, names(i))
        Next
        Return current
    End Function

    Private Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim index As Integer = -1
        Dim open = name.IndexOf("("c)
        If open > 0 Then
            index = Integer.Parse(name.Substring(open + 1, name.Length - open - 2))
            name = name.Substring(0, open)
        End If
        Dim value As Object = Nothing
        Dim found = False
        Dim t = target.GetType()
        While t IsNot Nothing AndAlso Not found
            Dim field = t.GetField(name, AnyMember Or BindingFlags.DeclaredOnly)
            If field IsNot Nothing Then
                value = field.GetValue(target) : found = True
            Else
                Dim prop = t.GetProperty(name, AnyMember Or BindingFlags.DeclaredOnly, Nothing, Nothing, Type.EmptyTypes, Nothing)
                If prop IsNot Nothing Then value = prop.GetValue(target, Nothing) : found = True
            End If
            t = t.BaseType
        End While
        If Not found Then Throw New MissingMemberException(target.GetType().Name, name)
        If index >= 0 Then value = If(TypeOf value Is Array, DirectCast(value, Array).GetValue(index), CallByName(value, "Item", CallType.Get, index))

        Return value
    End Function

    Private Sub Assign(ByVal path As String, ByVal text As String)
        Dim dot = path.LastIndexOf("."c)
        Dim target = Resolve(path.Substring(0, dot))
        Dim name = path.Substring(dot + 1)
        Dim t = target.GetType()
        While t IsNot Nothing
            Dim field = t.GetField(name, AnyMember Or BindingFlags.DeclaredOnly)
            If field IsNot Nothing Then field.SetValue(target, Convert.ChangeType(text, field.FieldType)) : Return
            Dim prop = t.GetProperty(name, AnyMember Or BindingFlags.DeclaredOnly, Nothing, Nothing, Type.EmptyTypes, Nothing)
            If prop IsNot Nothing Then prop.SetValue(target, Convert.ChangeType(text, prop.PropertyType), Nothing) : Return
            t = t.BaseType
        End While
        Throw New MissingMemberException(target.GetType().Name, name)
    End Sub

    Private Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Dim t = target.GetType()
        While t IsNot Nothing
            Dim method = t.GetMethods(AnyMember Or BindingFlags.DeclaredOnly).FirstOrDefault(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length)
            If method IsNot Nothing Then Return method.Invoke(target, args)
            t = t.BaseType
        End While
        Throw New MissingMethodException(target.GetType().Name, name)
    End Function

End Module

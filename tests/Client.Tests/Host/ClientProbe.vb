' Test helper (not part of the product): the probe commands Client Host takes on standard input, run
' on the window's thread. A path names an open form by its type (the newest one) and then members,
' fields or properties of any access, e.g. "mdiMain.StatusBarMdiMain1.AmsCompany"; "Name(2)"
' reads the default indexer of Name.
'   forms                 the visible forms: "Type:Text" joined by " | "
'   get <path>            the value's text
'   set <path> <text>     sets a field or property (the text converted to its type)
'   click <path>          PerformClick on a button or menu item, without waiting for it
'   call <path>           calls a method without arguments, without waiting for it
'   key <path> <keys>     raises KeyDown and KeyUp on a control (Keys names joined by "+")
'   nodes <path>          a tree view's nodes, depth first, "/"-indented, joined by " | "
'   log                   the client's log file (GarreFenDlg.LogFileName)
'   select <path> <text>  selects the first node of a tree view whose text holds the text
'   open <path> <text>    selects that node and double-clicks it, without waiting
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
        Dim ui = UiForm()
        If ui Is Nothing Then Throw New InvalidOperationException("No window is open yet.")
        Select Case parts(0)
            Case "forms"
                Return CStr(ui.Invoke(New Func(Of String)(
                    Function() String.Join(" | ", Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).Select(Function(f) f.GetType().Name & ":" & f.Text)))))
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

' Stand-in for DevExpress.XtraBars.Docking2010.Views.Tabbed (outside code): MDI children as tabs.
' A strip of tabs sits above the MDI client; every docked child fills the client without a border
' and its tab brings it to the front. Tabs are kept in document groups shown one after another on
' the strip. A floated child leaves the MDI parent as a window of its own; docking puts it back.
' Right-click on a tab opens the tab menu (PopupMenuShowing lets the caller change it), a
' double-click floats the document and the cross on a tab closes its form.

Namespace DevExpress.XtraBars.Docking2010.Views.Tabbed

    Public Class Document
        Inherits BaseDocument

        Public Sub New(view As BaseView, control As Control)
            MyBase.New(view, control)
        End Sub

        ''' <summary>The group the tab is in; Nothing while floating.</summary>
        Public Property Parent As DocumentGroup
    End Class

    Public Class DocumentGroup
        Public ReadOnly Property Items As New List(Of Document)
    End Class

    Public Class TabbedViewPageAppearance
        Public ReadOnly Property Header As New Utils.AppearanceObject
        Public ReadOnly Property HeaderActive As New Utils.AppearanceObject
        Public ReadOnly Property HeaderHotTracked As New Utils.AppearanceObject
    End Class

    Public Class TabbedViewController
        Private ReadOnly mView As TabbedView

        Friend Sub New(view As TabbedView)
            mView = view
        End Sub

        Public Sub Float(document As BaseDocument)
            mView.FloatDocument(TryCast(document, Document))
        End Sub

        Public Sub Dock(document As BaseDocument)
            mView.DockDocument(TryCast(document, Document))
        End Sub

        Public Sub Activate(document As BaseDocument)
            If document IsNot Nothing Then mView.ActivateDocument(document.Control)
        End Sub

        Public Sub Close(document As BaseDocument)
            If document IsNot Nothing AndAlso document.Form IsNot Nothing Then document.Form.Close()
        End Sub

        ''' <summary>Puts the tab at the position in its group.</summary>
        Public Sub Move(document As Document, position As Integer)
            Dim grp As DocumentGroup = document.Parent
            If grp Is Nothing Then Return
            grp.Items.Remove(document)
            grp.Items.Insert(Math.Max(0, Math.Min(position, grp.Items.Count)), document)
            mView.Repaint()
        End Sub

        ''' <summary>Moves the tab to the end of the next (or previous) group, where there is one.</summary>
        Public Sub MoveToDocumentGroup(document As Document, moveNext As Boolean)
            Dim groups As List(Of DocumentGroup) = mView.DocumentGroups
            Dim i As Integer = groups.IndexOf(document.Parent)
            If i < 0 Then Return
            Dim target As Integer = If(moveNext, i + 1, i - 1)
            If target < 0 OrElse target >= groups.Count Then Return
            mView.PutInGroup(document, groups(target))
        End Sub

        ''' <summary>Makes a new group after the tab's group and moves the tab into it.</summary>
        Public Sub CreateNewDocumentGroup(document As Document)
            Dim groups As List(Of DocumentGroup) = mView.DocumentGroups
            Dim grp As New DocumentGroup
            groups.Insert(groups.IndexOf(document.Parent) + 1, grp)
            mView.PutInGroup(document, grp)
        End Sub
    End Class

    Public Class TabbedView
        Inherits BaseView

        Private mForm As Form
        Private mClient As MdiClient
        Private WithEvents mStrip As TabStrip
        Private mLastActive As BaseDocument
        Private mLastActiveFloat As BaseDocument
        Private mFitting As Boolean

        Public ReadOnly Property DocumentGroups As New List(Of DocumentGroup)
        Public ReadOnly Property AppearancePage As New TabbedViewPageAppearance
        Public ReadOnly Property Controller As TabbedViewController

        Public Sub New()
            Controller = New TabbedViewController(Me)
            AddHandler Appearance.Changed, AddressOf AppearanceChanged
            For Each a As Utils.AppearanceObject In {AppearancePage.Header, AppearancePage.HeaderActive, AppearancePage.HeaderHotTracked}
                AddHandler a.Changed, Sub() Repaint()
            Next
        End Sub

        Public Sub New(container As ComponentModel.IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>The docked document whose form is the active MDI child.</summary>
        Public ReadOnly Property ActiveDocument As BaseDocument
            Get
                If mForm Is Nothing OrElse mForm.ActiveMdiChild Is Nothing Then Return Nothing
                For Each d As BaseDocument In Documents
                    If d.Control Is mForm.ActiveMdiChild Then Return d
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ActiveFloatDocument As BaseDocument
            Get
                If mLastActiveFloat IsNot Nothing AndAlso FloatDocuments.Contains(mLastActiveFloat) Then Return mLastActiveFloat
                Return Nothing
            End Get
        End Property

        Friend Overrides Sub Attach(manager As DocumentManager, mdiParent As Form)
            If mForm Is mdiParent Then Return
            Me.Manager = manager
            mForm = mdiParent
            If Not mForm.IsMdiContainer Then mForm.IsMdiContainer = True
            For Each c As Control In mForm.Controls
                If TypeOf c Is MdiClient Then mClient = DirectCast(c, MdiClient)
            Next
            mStrip = New TabStrip(Me) With {.Dock = DockStyle.Top}
            mForm.Controls.Add(mStrip)
            ' The strip is docked right before the MDI client, so it lies just above it. Mono lays
            ' the MDI client out after all other controls, so there the strip goes to the front;
            ' .NET lays out from the back, so there it goes just behind the client.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                mForm.Controls.SetChildIndex(mStrip, 0)
            Else
                mForm.Controls.SetChildIndex(mStrip, mForm.Controls.GetChildIndex(mClient) + 1)
            End If
            If Appearance.BackColor.IsEmpty Then Appearance.BackColor = mClient.BackColor Else AppearanceChanged(Me, EventArgs.Empty)
            AddHandler mClient.ControlAdded, AddressOf ClientControlAdded
            AddHandler mClient.Resize, Sub() FitDockedForms()
            AddHandler mForm.MdiChildActivate, AddressOf MdiChildActivated
            For Each child As Form In mForm.MdiChildren
                AddForm(child)
            Next
        End Sub

        Private Sub AppearanceChanged(sender As Object, e As EventArgs)
            If mClient IsNot Nothing AndAlso Appearance.Options.UseBackColor AndAlso Not Appearance.BackColor.IsEmpty Then
                mClient.BackColor = Appearance.BackColor
            End If
        End Sub

        Friend Overrides Sub Repaint()
            If mStrip IsNot Nothing Then
                mStrip.UpdateHeight()
                mStrip.Invalidate()
            End If
        End Sub

        Private Sub ClientControlAdded(sender As Object, e As ControlEventArgs)
            Dim f As Form = TryCast(e.Control, Form)
            If f IsNot Nothing AndAlso FindDocument(f) Is Nothing Then AddForm(f)
        End Sub

        Private Sub AddForm(f As Form)
            Dim doc As New Document(Me, f)
            doc.SavedBorderStyle = f.FormBorderStyle
            If DocumentGroups.Count = 0 Then DocumentGroups.Add(New DocumentGroup)
            Dim grp As DocumentGroup = DocumentGroups(0)
            Dim active As Document = TryCast(ActiveDocument, Document)
            If active IsNot Nothing AndAlso active.Parent IsNot Nothing Then grp = active.Parent
            grp.Items.Add(doc)
            doc.Parent = grp
            Documents.Add(doc)
            AddHandler f.FormClosed, Sub() RemoveDocument(doc)
            AddHandler f.Disposed, Sub() RemoveDocument(doc)
            AddHandler f.TextChanged, Sub() Repaint()
            AddHandler f.Activated, Sub() FormActivated(doc)
            ' A docked form that is moved or sized (the MDI parent places new children itself) is
            ' put back over the whole client.
            AddHandler f.LocationChanged, Sub() Refit(doc)
            AddHandler f.SizeChanged, Sub() Refit(doc)
            Fit(f)
            RaiseDocumentAdded(doc)
            Repaint()
        End Sub

        Private Sub RemoveDocument(doc As Document)
            If Not Documents.Contains(doc) AndAlso Not FloatDocuments.Contains(doc) Then Return
            Documents.Remove(doc)
            FloatDocuments.Remove(doc)
            LeaveGroup(doc)
            If mLastActive Is doc Then mLastActive = Nothing
            If mLastActiveFloat Is doc Then mLastActiveFloat = Nothing
            RaiseDocumentClosed(doc)
            Repaint()
        End Sub

        ''' <summary>Takes the tab out of its group; a group left empty goes.</summary>
        Private Sub LeaveGroup(doc As Document)
            Dim grp As DocumentGroup = doc.Parent
            doc.Parent = Nothing
            If grp Is Nothing Then Return
            grp.Items.Remove(doc)
            If grp.Items.Count = 0 Then DocumentGroups.Remove(grp)
        End Sub

        Friend Sub PutInGroup(doc As Document, grp As DocumentGroup)
            If doc.Parent Is grp Then Return
            Dim old As DocumentGroup = doc.Parent
            If old IsNot Nothing Then old.Items.Remove(doc)
            grp.Items.Add(doc)
            doc.Parent = grp
            If old IsNot Nothing AndAlso old.Items.Count = 0 Then DocumentGroups.Remove(old)
            Repaint()
        End Sub

        ''' <summary>A docked form fills the MDI client, without a border.</summary>
        Private Sub Fit(f As Form)
            If mClient Is Nothing Then Return
            mFitting = True
            Try
                f.StartPosition = FormStartPosition.Manual
                If f.FormBorderStyle <> FormBorderStyle.None Then f.FormBorderStyle = FormBorderStyle.None
                If f.WindowState <> FormWindowState.Normal Then f.WindowState = FormWindowState.Normal
                f.Bounds = mClient.ClientRectangle
            Finally
                mFitting = False
            End Try
        End Sub

        Private Sub Refit(doc As Document)
            If mFitting OrElse doc.IsFloating OrElse doc.Form Is Nothing OrElse doc.Form.IsDisposed OrElse mClient Is Nothing Then Return
            If doc.Form.MdiParent Is Nothing OrElse doc.Form.Bounds = mClient.ClientRectangle Then Return
            Fit(doc.Form)
        End Sub

        Private Sub FitDockedForms()
            For Each d As BaseDocument In Documents
                If d.Form IsNot Nothing AndAlso Not d.Form.IsDisposed Then Fit(d.Form)
            Next
        End Sub

        Private Sub MdiChildActivated(sender As Object, e As EventArgs)
            Dim doc As BaseDocument = ActiveDocument
            If doc IsNot Nothing AndAlso doc IsNot mLastActive Then
                mLastActive = doc
                RaiseDocumentActivated(doc)
            End If
            Repaint()
        End Sub

        Private Sub FormActivated(doc As Document)
            If doc.IsFloating Then
                mLastActiveFloat = doc
                RaiseDocumentActivated(doc)
            End If
        End Sub

        ''' <summary>Brings the document of the control to the front and makes it active.</summary>
        Public Sub ActivateDocument(control As Control)
            Dim doc As BaseDocument = FindDocument(control)
            If doc Is Nothing OrElse doc.Form Is Nothing Then Return
            If doc.Form.WindowState = FormWindowState.Minimized Then doc.Form.WindowState = FormWindowState.Normal
            If Not doc.Form.Visible Then doc.Form.Show()
            doc.Form.BringToFront()
            doc.Form.Activate()
            If Not doc.IsFloating AndAlso doc IsNot mLastActive Then
                mLastActive = doc
                RaiseDocumentActivated(doc)
            End If
            Repaint()
        End Sub

        Friend Sub FloatDocument(doc As Document)
            If doc Is Nothing OrElse doc.IsFloating OrElse doc.Form Is Nothing Then Return
            If Not RaiseBeginFloating(doc) Then Return
            Dim f As Form = doc.Form
            Dim origin As Point = mClient.PointToScreen(Point.Empty)
            Dim bounds As Rectangle = doc.FloatBounds
            If bounds.IsEmpty Then bounds = New Rectangle(origin.X + 30, origin.Y + 30, Math.Max(200, mClient.ClientSize.Width * 3 \ 4), Math.Max(150, mClient.ClientSize.Height * 3 \ 4))
            Documents.Remove(doc)
            LeaveGroup(doc)
            doc.IsFloating = True
            FloatDocuments.Add(doc)
            DropMdiManagerHandlers(f)
            f.MdiParent = Nothing
            f.FormBorderStyle = doc.SavedBorderStyle
            f.StartPosition = FormStartPosition.Manual
            f.Bounds = bounds
            f.Show()
            f.Activate()
            mLastActiveFloat = doc
            RaiseFloating(doc)
            Repaint()
        End Sub

        ''' <summary>
        ''' Mono's WinForms leaves the handlers of its MDI window manager on a form taken out of its
        ''' MDI parent, and they fail when the form is moved or its window made again (which leaving
        ''' the parent does); they are taken off first. (On .NET there are none to take off.)
        ''' </summary>
        Private Shared Sub DropMdiManagerHandlers(f As Form)
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
            Dim eventsProperty As Reflection.PropertyInfo = GetType(ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Dim list As ComponentModel.EventHandlerList = DirectCast(eventsProperty.GetValue(f, Nothing), ComponentModel.EventHandlerList)
            For Each t As Type In {GetType(Control), GetType(Form)}
                For Each field As Reflection.FieldInfo In t.GetFields(flags)
                    If field.FieldType IsNot GetType(Object) Then Continue For
                    Dim key As Object = field.GetValue(Nothing)
                    Dim handlers As [Delegate] = If(key Is Nothing, Nothing, list(key))
                    If handlers Is Nothing Then Continue For
                    For Each h As [Delegate] In handlers.GetInvocationList()
                        If h.Target IsNot Nothing AndAlso h.Target.GetType().Name = "MdiWindowManager" Then list.RemoveHandler(key, h)
                    Next
                Next
            Next
        End Sub

        Friend Sub DockDocument(doc As Document)
            If doc Is Nothing OrElse Not doc.IsFloating OrElse doc.Form Is Nothing Then Return
            Dim f As Form = doc.Form
            doc.FloatBounds = f.Bounds
            doc.SavedBorderStyle = f.FormBorderStyle
            FloatDocuments.Remove(doc)
            doc.IsFloating = False
            If DocumentGroups.Count = 0 Then DocumentGroups.Add(New DocumentGroup)
            DocumentGroups(0).Items.Add(doc)
            doc.Parent = DocumentGroups(0)
            Documents.Add(doc)
            If mLastActiveFloat Is doc Then mLastActiveFloat = Nothing
            ' Sized to the client before it joins, so the MDI client sees no child reaching past it.
            Fit(f)
            f.MdiParent = mForm
            Fit(f)
            f.Show()
            ActivateDocument(f)
            RaiseEndDocking(doc)
            Repaint()
        End Sub

        ''' <summary>The tab menu: the view's items, then PopupMenuShowing, then the menu.</summary>
        Friend Sub ShowTabMenu(doc As Document, pt As Point)
            Dim menu As New Utils.Menu.DXPopupMenu
            If doc IsNot Nothing Then
                If doc.Properties.CanClose Then menu.Items.Add(New Utils.Menu.DXMenuItem("Close", Sub() Controller.Close(doc)))
                menu.Items.Add(New Utils.Menu.DXMenuItem("Close All But This", Sub() CloseAllBut(doc)))
                menu.Items.Add(New Utils.Menu.DXMenuItem("Float", Sub() FloatDocument(doc)) With {.BeginGroup = True})
                If doc.Parent IsNot Nothing AndAlso doc.Parent.Items.Count > 1 Then
                    menu.Items.Add(New Utils.Menu.DXMenuItem("New Tab Group", Sub() Controller.CreateNewDocumentGroup(doc)) With {.BeginGroup = True})
                End If
                Dim i As Integer = DocumentGroups.IndexOf(doc.Parent)
                If i >= 0 AndAlso i < DocumentGroups.Count - 1 Then menu.Items.Add(New Utils.Menu.DXMenuItem("Move to Next Tab Group", Sub() Controller.MoveToDocumentGroup(doc, True)))
                If i > 0 Then menu.Items.Add(New Utils.Menu.DXMenuItem("Move to Previous Tab Group", Sub() Controller.MoveToDocumentGroup(doc, False)))
            End If
            Dim e As New PopupMenuShowingEventArgs(menu, New BaseViewHitInfo(doc))
            RaisePopupMenuShowing(e)
            If e.Allow Then menu.ShowPopup(mStrip, pt)
        End Sub

        Private Sub CloseAllBut(doc As Document)
            For Each d As BaseDocument In New List(Of BaseDocument)(Documents)
                If d IsNot doc AndAlso d.Properties.CanClose AndAlso d.Form IsNot Nothing Then d.Form.Close()
            Next
        End Sub

        ''' <summary>The strip of tabs above the MDI client.</summary>
        Friend Class TabStrip
            Inherits Control

            Private ReadOnly mView As TabbedView
            Private ReadOnly mTip As New ToolTip
            Private mHot As Document
            Private mTipDoc As Document

            Public Sub New(view As TabbedView)
                mView = view
                SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
                SetStyle(ControlStyles.Selectable, False)
                UpdateHeight()
            End Sub

            Private Function HeaderFont() As Font
                Return mView.AppearancePage.Header.GetFont(Font)
            End Function

            Friend Sub UpdateHeight()
                Dim h As Integer = 0
                For Each a As Utils.AppearanceObject In {mView.AppearancePage.Header, mView.AppearancePage.HeaderActive, mView.AppearancePage.HeaderHotTracked}
                    h = Math.Max(h, a.GetFont(Font).Height)
                Next
                Height = h + 10
            End Sub

            ''' <summary>The tabs in order, group after group, each with its bounds and close box.</summary>
            Private Function Layout(g As Graphics) As List(Of Tuple(Of Document, Rectangle, Rectangle))
                Dim result As New List(Of Tuple(Of Document, Rectangle, Rectangle))
                Dim x As Integer = 2
                For Each grp As DocumentGroup In mView.DocumentGroups
                    If x > 2 Then x += 8
                    For Each d As Document In grp.Items
                        Dim f As Font = If(d Is mHot, mView.AppearancePage.HeaderHotTracked.GetFont(HeaderFont()), HeaderFont())
                        Dim w As Integer = TextRenderer.MeasureText(g, d.Caption, f).Width + 16
                        Dim closeBox As Rectangle = Rectangle.Empty
                        If d.Properties.CanClose Then
                            closeBox = New Rectangle(x + w - 4, (Height - 12) \ 2, 12, 12)
                            w += 16
                        End If
                        result.Add(Tuple.Create(d, New Rectangle(x, 2, w, Height - 2), closeBox))
                        x += w + 1
                    Next
                Next
                Return result
            End Function

            Private Function HitTest(pt As Point, ByRef onClose As Boolean) As Document
                Using g As Graphics = CreateGraphics()
                    For Each t In Layout(g)
                        If t.Item2.Contains(pt) Then
                            onClose = t.Item3.Contains(pt)
                            Return t.Item1
                        End If
                    Next
                End Using
                Return Nothing
            End Function

            Protected Overrides Sub OnPaint(e As PaintEventArgs)
                Dim g As Graphics = e.Graphics
                g.Clear(SystemColors.Control)
                Dim active As BaseDocument = mView.ActiveDocument
                For Each t In Layout(g)
                    Dim d As Document = t.Item1, r As Rectangle = t.Item2
                    Dim isActive As Boolean = d Is active
                    Dim look As Utils.AppearanceObject = If(isActive, mView.AppearancePage.HeaderActive, If(d Is mHot, mView.AppearancePage.HeaderHotTracked, mView.AppearancePage.Header))
                    Dim back As Color = look.GetBackColor(If(isActive, SystemColors.Window, If(d Is mHot, SystemColors.ControlLightLight, SystemColors.ControlLight)))
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, r)
                    End Using
                    g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1)
                    Dim f As Font = look.GetFont(HeaderFont())
                    If isActive AndAlso Not mView.AppearancePage.HeaderActive.Options.UseFont Then f = New Font(HeaderFont(), FontStyle.Bold)
                    Dim textRect As New Rectangle(r.X + 6, r.Y, r.Width - 12 - If(t.Item3.IsEmpty, 0, 16), r.Height)
                    TextRenderer.DrawText(g, d.Caption, f, textRect, look.GetForeColor(SystemColors.ControlText), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
                    If Not t.Item3.IsEmpty Then
                        Dim c As Rectangle = t.Item3
                        c.Inflate(-2, -2)
                        Using p As New Pen(SystemColors.ControlDarkDark, 1.5F)
                            g.DrawLine(p, c.Left, c.Top, c.Right, c.Bottom)
                            g.DrawLine(p, c.Left, c.Bottom, c.Right, c.Top)
                        End Using
                    End If
                Next
                g.DrawLine(SystemPens.ControlDark, 0, Height - 1, Width, Height - 1)
            End Sub

            Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
                MyBase.OnMouseMove(e)
                Dim onClose As Boolean
                Dim d As Document = HitTest(e.Location, onClose)
                If d IsNot mHot Then
                    mHot = d
                    Invalidate()
                End If
                If d IsNot mTipDoc Then
                    mTipDoc = d
                    mTip.SetToolTip(Me, If(d Is Nothing, Nothing, d.Tooltip))
                End If
            End Sub

            Protected Overrides Sub OnMouseLeave(e As EventArgs)
                MyBase.OnMouseLeave(e)
                mHot = Nothing
                Invalidate()
            End Sub

            Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
                MyBase.OnMouseUp(e)
                Dim onClose As Boolean
                Dim d As Document = HitTest(e.Location, onClose)
                If e.Button = MouseButtons.Right Then
                    mView.ShowTabMenu(d, e.Location)
                ElseIf d IsNot Nothing AndAlso e.Button = MouseButtons.Left Then
                    If onClose Then
                        mView.Controller.Close(d)
                    Else
                        mView.ActivateDocument(d.Control)
                    End If
                End If
            End Sub

            Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
                MyBase.OnMouseDoubleClick(e)
                Dim onClose As Boolean
                Dim d As Document = HitTest(e.Location, onClose)
                If d IsNot Nothing AndAlso Not onClose AndAlso d.Properties.AllowFloat <> Utils.DefaultBoolean.False Then mView.FloatDocument(d)
            End Sub

            Protected Overrides Sub Dispose(disposing As Boolean)
                If disposing Then mTip.Dispose()
                MyBase.Dispose(disposing)
            End Sub
        End Class
    End Class

End Namespace

' Stand-in for DevComponents DotNetBar's virtual (touch) keyboard (outside code). A Keyboard holds
' layouts of keys; a KeyboardControl draws the current layout through a Renderer and, when a key
' is pressed, sends the key's text with SendKeys to the focused control of the active window,
' then switches layout as the key says. TouchKeyboard shows a KeyboardControl in a floating
' window that does not take the focus.

Namespace DevComponents.DotNetBar.Keyboard

    Public Enum KeyStyle
        [Default]
        Dark
        Light
        Down
        DownMomentary
    End Enum

    Public Enum TouchKeyboardStyle
        Inline
        Floating
    End Enum

    ''' <summary>One key: its caption, the SendKeys text it sends and its place in layout units.</summary>
    Public Class Key
        Public Sub New(caption As String, info As String, hint As String, bounds As Rectangle, style As KeyStyle, changeToLayout As Integer, changeToLayoutEx As Integer)
            Me.Caption = caption
            Me.Info = info
            Me.Hint = hint
            Me.Bounds = bounds
            Me.Style = style
            Me.ChangeToLayout = changeToLayout
            Me.ChangeToLayoutEx = changeToLayoutEx
        End Sub

        Public Property Caption As String
        ''' <summary>The text sent; Nothing sends the caption, an empty text sends nothing.</summary>
        Public Property Info As String
        Public Property Hint As String
        Public Property Bounds As Rectangle
        Public Property Style As KeyStyle
        ''' <summary>The layout to show after the key: an index, NoChange or PreviousLayout.</summary>
        Public Property ChangeToLayout As Integer
        ''' <summary>The layout for a double press of the key (NoChange: as a single press).</summary>
        Public Property ChangeToLayoutEx As Integer

        Public ReadOnly Property SendText As String
            Get
                Return If(Info Is Nothing, Caption, Info)
            End Get
        End Property
    End Class

    Public Class KeyboardLayout
        Public Const NoChange As Integer = -1
        Public Const PreviousLayout As Integer = -2

        Private ReadOnly mKeys As New List(Of Key)

        Public ReadOnly Property Keys As List(Of Key)
            Get
                Return mKeys
            End Get
        End Property

        ''' <summary>The extent of all keys, in layout units.</summary>
        Friend Function LayoutSize() As Size
            Dim w As Integer = 1, h As Integer = 1
            For Each k As Key In mKeys
                w = Math.Max(w, k.Bounds.Right)
                h = Math.Max(h, k.Bounds.Bottom)
            Next
            Return New Size(w, h)
        End Function
    End Class

    ''' <summary>A layout filled line by line from the left.</summary>
    Public Class LinearKeyboardLayout
        Inherits KeyboardLayout

        Private mX As Integer
        Private mY As Integer
        Private mLineHeight As Integer

        Public Sub AddKey(caption As String, Optional info As String = Nothing, Optional hint As String = Nothing,
                          Optional width As Integer = 10, Optional height As Integer = 10, Optional style As KeyStyle = KeyStyle.Default,
                          Optional changeToLayout As Integer = NoChange, Optional changeToLayoutEx As Integer = NoChange)
            Keys.Add(New Key(caption, info, hint, New Rectangle(mX, mY, width, height), style, changeToLayout, changeToLayoutEx))
            mX += width
            mLineHeight = Math.Max(mLineHeight, height)
        End Sub

        Public Sub AddSpace(width As Integer)
            mX += width
        End Sub

        Public Sub AddLine()
            mY += If(mLineHeight = 0, 10, mLineHeight)
            mX = 0
            mLineHeight = 0
        End Sub
    End Class

    ''' <summary>
    ''' A keyboard starts with five layouts of its own: 0 letters, 1 shifted letters (for one key),
    ''' 2 capitals (locked), 3 digits and punctuation, 4 more symbols. Callers add theirs after these.
    ''' </summary>
    Public Class Keyboard
        Private ReadOnly mLayouts As New List(Of KeyboardLayout)
        Private mCurrentLayoutIndex As Integer
        Private ReadOnly mHistory As New List(Of Integer)

        Public Event CurrentLayoutChanged As EventHandler

        Public Sub New()
            Dim letters As String() = {"qwertyuiop", "asdfghjkl", "zxcvbnm"}
            mLayouts.Add(LettersLayout(letters, False, KeyStyle.Default, 1, 2, KeyboardLayout.NoChange))
            mLayouts.Add(LettersLayout(letters, True, KeyStyle.Down, 0, 2, KeyboardLayout.PreviousLayout))
            mLayouts.Add(LettersLayout(letters, True, KeyStyle.DownMomentary, 0, KeyboardLayout.NoChange, KeyboardLayout.NoChange))
            mLayouts.Add(SymbolsLayout({"1234567890", "-/:;(){}$&@", ".,?!'""%"}, "#+=", 4))
            mLayouts.Add(SymbolsLayout({"[]{}#%^*+=", "_\|~<>", ".,?!'""`"}, "123", KeyboardLayout.PreviousLayout))
        End Sub

        Private Shared Function Escape(ch As Char) As String
            If "+^%~(){}[]".IndexOf(ch) >= 0 Then Return "{" & ch & "}"
            Return ch.ToString()
        End Function

        Private Shared Function LettersLayout(rows As String(), upper As Boolean, shiftStyle As KeyStyle, shiftTo As Integer, shiftEx As Integer, afterKey As Integer) As LinearKeyboardLayout
            Dim lo As New LinearKeyboardLayout
            For r As Integer = 0 To rows.Length - 1
                lo.AddSpace(r * 5)
                If r = 2 Then lo.AddKey("Shift", "", "", 10, 10, shiftStyle, shiftTo, shiftEx)
                For Each c As Char In rows(r)
                    Dim s As String = If(upper, Char.ToUpper(c), c).ToString()
                    lo.AddKey(s, s, "", 10, 10, KeyStyle.Default, afterKey)
                Next
                If r = 0 Then lo.AddKey("Backspace", "{BACKSPACE}", "", 15, 10)
                If r = 1 Then lo.AddKey("Enter", "{ENTER}", "", 15, 10)
                lo.AddLine()
            Next
            lo.AddKey("123", "", "", 15, 10, KeyStyle.Default, 3)
            lo.AddKey(" ", Nothing, "", 60, 10)
            lo.AddKey("<", "{LEFT}")
            lo.AddKey(">", "{RIGHT}")
            Return lo
        End Function

        Private Shared Function SymbolsLayout(rows As String(), otherCaption As String, otherTo As Integer) As LinearKeyboardLayout
            Dim lo As New LinearKeyboardLayout
            For r As Integer = 0 To rows.Length - 1
                For Each c As Char In rows(r)
                    lo.AddKey(c.ToString(), Escape(c))
                Next
                If r = 0 Then lo.AddKey("Backspace", "{BACKSPACE}", "", 15, 10)
                If r = 1 Then lo.AddKey("Enter", "{ENTER}", "", 15, 10)
                lo.AddLine()
            Next
            lo.AddKey("abc", "", "", 15, 10, KeyStyle.Default, KeyboardLayout.PreviousLayout)
            lo.AddKey(otherCaption, "", "", 15, 10, KeyStyle.Default, otherTo)
            lo.AddKey(" ", Nothing, "", 60, 10)
            lo.AddKey("Tab", "{TAB}", "", 15, 10)
            Return lo
        End Function

        Public ReadOnly Property Layouts As List(Of KeyboardLayout)
            Get
                Return mLayouts
            End Get
        End Property

        Public Property CurrentLayoutIndex As Integer
            Get
                Return mCurrentLayoutIndex
            End Get
            Set(value As Integer)
                If value < 0 OrElse value >= mLayouts.Count Then Throw New ArgumentOutOfRangeException(NameOf(value))
                mCurrentLayoutIndex = value
                RaiseEvent CurrentLayoutChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property CurrentLayout As KeyboardLayout
            Get
                If mLayouts.Count = 0 Then Return Nothing
                Return mLayouts(Math.Min(mCurrentLayoutIndex, mLayouts.Count - 1))
            End Get
        End Property

        ''' <summary>Applies a key's layout change: an index (remembering this one) or back to the last.</summary>
        Friend Sub ChangeLayout(target As Integer)
            If target = KeyboardLayout.PreviousLayout Then
                If mHistory.Count > 0 Then
                    Dim back As Integer = mHistory(mHistory.Count - 1)
                    mHistory.RemoveAt(mHistory.Count - 1)
                    If back < mLayouts.Count Then CurrentLayoutIndex = back
                End If
            ElseIf target >= 0 AndAlso target < mLayouts.Count AndAlso target <> mCurrentLayoutIndex Then
                mHistory.Add(mCurrentLayoutIndex)
                If mHistory.Count > 20 Then mHistory.RemoveAt(0)
                CurrentLayoutIndex = target
            End If
        End Sub
    End Class

    Public Class VirtualKeyboardColorTable
        Private ReadOnly mBrushes As New Dictionary(Of String, SolidBrush)

        Public Property BackgroundColor As Color = Color.FromArgb(60, 60, 60)
        Public Property KeysColor As Color = Color.FromArgb(110, 110, 110)
        Public Property DarkKeysColor As Color = Color.FromArgb(40, 40, 40)
        Public Property LightKeysColor As Color = Color.FromArgb(170, 170, 170)
        Public Property PressedKeysColor As Color = Color.FromArgb(200, 200, 200)
        Public Property DownKeysColor As Color = Color.White
        Public Property DownTextColor As Color = Color.Black
        Public Property TextColor As Color = Color.White
        Public Property ToggleTextColor As Color = Color.Black
        Public Property TopBarTextColor As Color = Color.White

        ''' <summary>A brush of the colour, made again when the colour has changed.</summary>
        Private Function BrushOf(name As String, c As Color) As Brush
            Dim b As SolidBrush = Nothing
            If Not mBrushes.TryGetValue(name, b) OrElse b.Color <> c Then
                If b IsNot Nothing Then b.Dispose()
                b = New SolidBrush(c)
                mBrushes(name) = b
            End If
            Return b
        End Function

        Public ReadOnly Property BackgroundBrush As Brush
            Get
                Return BrushOf("Background", BackgroundColor)
            End Get
        End Property
        Public ReadOnly Property KeysBrush As Brush
            Get
                Return BrushOf("Keys", KeysColor)
            End Get
        End Property
        Public ReadOnly Property DarkKeysBrush As Brush
            Get
                Return BrushOf("DarkKeys", DarkKeysColor)
            End Get
        End Property
        Public ReadOnly Property LightKeysBrush As Brush
            Get
                Return BrushOf("LightKeys", LightKeysColor)
            End Get
        End Property
        Public ReadOnly Property PressedKeysBrush As Brush
            Get
                Return BrushOf("PressedKeys", PressedKeysColor)
            End Get
        End Property
        Public ReadOnly Property DownKeysBrush As Brush
            Get
                Return BrushOf("DownKeys", DownKeysColor)
            End Get
        End Property
        Public ReadOnly Property DownTextBrush As Brush
            Get
                Return BrushOf("DownText", DownTextColor)
            End Get
        End Property
        Public ReadOnly Property TextBrush As Brush
            Get
                Return BrushOf("Text", TextColor)
            End Get
        End Property
        Public ReadOnly Property ToggleTextBrush As Brush
            Get
                Return BrushOf("ToggleText", ToggleTextColor)
            End Get
        End Property
        Public ReadOnly Property TopBarTextBrush As Brush
            Get
                Return BrushOf("TopBarText", TopBarTextColor)
            End Get
        End Property
    End Class

    Public Class BackgroundRendererEventArgs
        Inherits EventArgs
        Public Sub New(g As Graphics, bounds As Rectangle)
            Me.Graphics = g
            Me.Bounds = bounds
        End Sub
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
    End Class

    Public Class KeyRendererEventArgs
        Inherits EventArgs
        Public Sub New(g As Graphics, key As Key, isDown As Boolean, bounds As Rectangle)
            Me.Graphics = g
            Me.Key = key
            Me.IsDown = isDown
            Me.Bounds = bounds
        End Sub
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Key As Key
        Public ReadOnly Property IsDown As Boolean
        Public ReadOnly Property Bounds As Rectangle
    End Class

    Public Class TopBarRendererEventArgs
        Inherits EventArgs
        Public Sub New(g As Graphics, bounds As Rectangle, text As String)
            Me.Graphics = g
            Me.Bounds = bounds
            Me.Text = text
        End Sub
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property Text As String
    End Class

    Public Class CloseButtonRendererEventArgs
        Inherits EventArgs
        Public Sub New(g As Graphics, isDown As Boolean, bounds As Rectangle)
            Me.Graphics = g
            Me.IsDown = isDown
            Me.Bounds = bounds
        End Sub
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property IsDown As Boolean
        Public ReadOnly Property Bounds As Rectangle
    End Class

    ''' <summary>Draws a keyboard flat; subclasses override the parts they draw otherwise.</summary>
    Public Class Renderer
        Private mColorTable As New VirtualKeyboardColorTable

        Public Property ColorTable As VirtualKeyboardColorTable
            Get
                Return mColorTable
            End Get
            Set(value As VirtualKeyboardColorTable)
                mColorTable = If(value, New VirtualKeyboardColorTable)
            End Set
        End Property

        Public Overridable Sub DrawBackground(args As BackgroundRendererEventArgs)
            args.Graphics.FillRectangle(ColorTable.BackgroundBrush, args.Bounds)
        End Sub

        Public Overridable Sub DrawKey(args As KeyRendererEventArgs)
            Dim down As Boolean = args.IsDown OrElse args.Key.Style = KeyStyle.Down OrElse args.Key.Style = KeyStyle.DownMomentary
            Dim face As Brush
            If args.IsDown Then
                face = ColorTable.PressedKeysBrush
            ElseIf down Then
                face = ColorTable.DownKeysBrush
            ElseIf args.Key.Style = KeyStyle.Dark Then
                face = ColorTable.DarkKeysBrush
            ElseIf args.Key.Style = KeyStyle.Light Then
                face = ColorTable.LightKeysBrush
            Else
                face = ColorTable.KeysBrush
            End If
            args.Graphics.FillRectangle(face, args.Bounds)
            ' As large as a third of the key's height, smaller where the caption would not fit across.
            Dim size As Single = Math.Min(args.Bounds.Height / 3.0F, args.Bounds.Width / Math.Max(1.0F, args.Key.Caption.Length * 0.65F))
            Using f As New Font(SystemFonts.DefaultFont.FontFamily, Math.Max(6.0F, size), GraphicsUnit.Pixel),
                  fmt As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                args.Graphics.DrawString(args.Key.Caption, f, If(down AndAlso Not args.IsDown, ColorTable.DownTextBrush, ColorTable.TextBrush), args.Bounds, fmt)
            End Using
        End Sub

        Public Overridable Sub DrawTopBar(args As TopBarRendererEventArgs)
            Using f As New Font(SystemFonts.DefaultFont.FontFamily, Math.Max(6.0F, args.Bounds.Height / 2.0F), GraphicsUnit.Pixel)
                args.Graphics.DrawString(args.Text, f, ColorTable.TopBarTextBrush, args.Bounds)
            End Using
        End Sub

        Public Overridable Sub DrawCloseButton(args As CloseButtonRendererEventArgs)
            args.Graphics.FillRectangle(If(args.IsDown, ColorTable.PressedKeysBrush, ColorTable.KeysBrush), args.Bounds)
            Dim r As Rectangle = args.Bounds
            r.Inflate(-4, -4)
            Using p As New Pen(ColorTable.TextBrush, 2)
                args.Graphics.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom)
                args.Graphics.DrawLine(p, r.Left, r.Bottom, r.Right, r.Top)
            End Using
        End Sub
    End Class

    Public Class KeyboardKeyEventArgs
        Inherits EventArgs
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        ''' <summary>The SendKeys text of the key.</summary>
        Public ReadOnly Property Key As String
    End Class

    Public Class KeyboardKeyCancelEventArgs
        Inherits CancelEventArgs
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As String
    End Class

    Public Class CancelKeyboardEventArgs
        Inherits CancelEventArgs
    End Class

    Public Class KeyboardControl
        Inherits Control

        Private Const TopBarHeight As Integer = 24
        Private mKeyboard As Keyboard
        Private mRenderer As Renderer
        Private mColorTable As New VirtualKeyboardColorTable
        Private mIsTopBarVisible As Boolean = True
        Private mPressedKey As Key
        Private mCloseDown As Boolean
        Private mLastKey As Key
        Private mLastKeyTime As DateTime
        Private mDragFrom As Point?

        Public Event SendingKey As EventHandler(Of KeyboardKeyCancelEventArgs)
        Public Event KeySent As EventHandler(Of KeyboardKeyEventArgs)
        Friend Event CloseRequested As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            ' Pressing a key must leave the focus where the keys go.
            SetStyle(ControlStyles.Selectable, False)
            Text = "Keyboard"
            Keyboard = New Keyboard
            Renderer = New Renderer
        End Sub

        Public Property Keyboard As Keyboard
            Get
                Return mKeyboard
            End Get
            Set(value As Keyboard)
                If mKeyboard IsNot Nothing Then RemoveHandler mKeyboard.CurrentLayoutChanged, AddressOf LayoutChanged
                mKeyboard = value
                If mKeyboard IsNot Nothing Then AddHandler mKeyboard.CurrentLayoutChanged, AddressOf LayoutChanged
                Invalidate()
            End Set
        End Property

        Private Sub LayoutChanged(sender As Object, e As EventArgs)
            Invalidate()
        End Sub

        Public Property Renderer As Renderer
            Get
                Return mRenderer
            End Get
            Set(value As Renderer)
                mRenderer = If(value, New Renderer)
                mRenderer.ColorTable = mColorTable
                Invalidate()
            End Set
        End Property

        Public Property ColorTable As VirtualKeyboardColorTable
            Get
                Return mColorTable
            End Get
            Set(value As VirtualKeyboardColorTable)
                mColorTable = If(value, New VirtualKeyboardColorTable)
                mRenderer.ColorTable = mColorTable
                Invalidate()
            End Set
        End Property

        Public Property IsTopBarVisible As Boolean
            Get
                Return mIsTopBarVisible
            End Get
            Set(value As Boolean)
                mIsTopBarVisible = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Kept for the callers; mouse and touch both press keys here.</summary>
        Public Property TouchEnabled As Boolean

        Private Function TopBarBounds() As Rectangle
            Return New Rectangle(0, 0, ClientSize.Width, If(mIsTopBarVisible, TopBarHeight, 0))
        End Function

        Private Function CloseButtonBounds() As Rectangle
            Return New Rectangle(ClientSize.Width - TopBarHeight, 2, TopBarHeight - 4, TopBarHeight - 4)
        End Function

        ''' <summary>Where a key of the current layout is drawn, scaled to the control.</summary>
        Private Function KeyBounds(k As Key, layoutSize As Size) As Rectangle
            Dim top As Integer = TopBarBounds().Height
            Dim sx As Double = ClientSize.Width / layoutSize.Width
            Dim sy As Double = (ClientSize.Height - top) / layoutSize.Height
            Dim r As New Rectangle(CInt(k.Bounds.X * sx), top + CInt(k.Bounds.Y * sy), CInt(k.Bounds.Width * sx), CInt(k.Bounds.Height * sy))
            r.Inflate(-2, -2)
            Return r
        End Function

        Private Function KeyAt(pt As Point) As Key
            Dim lo As KeyboardLayout = If(mKeyboard Is Nothing, Nothing, mKeyboard.CurrentLayout)
            If lo Is Nothing Then Return Nothing
            Dim size As Size = lo.LayoutSize()
            For Each k As Key In lo.Keys
                If KeyBounds(k, size).Contains(pt) Then Return k
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            mRenderer.DrawBackground(New BackgroundRendererEventArgs(e.Graphics, ClientRectangle))
            If mIsTopBarVisible Then
                mRenderer.DrawTopBar(New TopBarRendererEventArgs(e.Graphics, TopBarBounds(), Text))
                mRenderer.DrawCloseButton(New CloseButtonRendererEventArgs(e.Graphics, mCloseDown, CloseButtonBounds()))
            End If
            Dim lo As KeyboardLayout = If(mKeyboard Is Nothing, Nothing, mKeyboard.CurrentLayout)
            If lo Is Nothing Then Return
            Dim size As Size = lo.LayoutSize()
            For Each k As Key In lo.Keys
                Dim r As Rectangle = KeyBounds(k, size)
                If r.Width > 0 AndAlso r.Height > 0 Then mRenderer.DrawKey(New KeyRendererEventArgs(e.Graphics, k, k Is mPressedKey, r))
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            If mIsTopBarVisible AndAlso CloseButtonBounds().Contains(e.Location) Then
                mCloseDown = True
            ElseIf mIsTopBarVisible AndAlso TopBarBounds().Contains(e.Location) Then
                mDragFrom = e.Location
            Else
                mPressedKey = KeyAt(e.Location)
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            ' Dragging the top bar moves the window the keyboard floats in.
            If mDragFrom.HasValue AndAlso TypeOf Parent Is Form Then
                Dim f As Form = DirectCast(Parent, Form)
                f.Location = New Point(f.Left + e.X - mDragFrom.Value.X, f.Top + e.Y - mDragFrom.Value.Y)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            mDragFrom = Nothing
            If mCloseDown Then
                mCloseDown = False
                Invalidate()
                If CloseButtonBounds().Contains(e.Location) Then
                    RaiseEvent CloseRequested(Me, EventArgs.Empty)
                End If
                Return
            End If
            Dim k As Key = mPressedKey
            mPressedKey = Nothing
            Invalidate()
            If k IsNot Nothing AndAlso k Is KeyAt(e.Location) Then PressKey(k)
        End Sub

        ''' <summary>Sends the key's text (unless a SendingKey handler cancels) and changes layout.</summary>
        Public Sub PressKey(k As Key)
            Dim doublePress As Boolean = k Is mLastKey AndAlso (DateTime.Now - mLastKeyTime).TotalMilliseconds <= SystemInformation.DoubleClickTime
            mLastKey = If(doublePress, Nothing, k)
            mLastKeyTime = DateTime.Now
            Dim text As String = k.SendText
            If Not String.IsNullOrEmpty(text) Then
                Dim cancelArgs As New KeyboardKeyCancelEventArgs(text)
                RaiseEvent SendingKey(Me, cancelArgs)
                If Not cancelArgs.Cancel Then
                    SendKeys.Send(text)
                    RaiseEvent KeySent(Me, New KeyboardKeyEventArgs(text))
                End If
            End If
            If mKeyboard Is Nothing Then Return
            If doublePress AndAlso k.ChangeToLayoutEx <> KeyboardLayout.NoChange Then
                mKeyboard.ChangeLayout(k.ChangeToLayoutEx)
            ElseIf k.ChangeToLayout <> KeyboardLayout.NoChange Then
                mKeyboard.ChangeLayout(k.ChangeToLayout)
            End If
        End Sub
    End Class

    ''' <summary>Shows a KeyboardControl in a window that floats over the owner and takes no focus.</summary>
    Public Class TouchKeyboard
        Inherits Component

        Private WithEvents mKeyboardControl As New KeyboardControl
        Private mForm As FloatingForm

        Public Event KeyboardOpening As EventHandler(Of CancelKeyboardEventArgs)
        Public Event KeyboardClosing As EventHandler(Of CancelKeyboardEventArgs)
        Public Event SendingKey As EventHandler(Of KeyboardKeyCancelEventArgs)
        Public Event KeySent As EventHandler(Of KeyboardKeyEventArgs)

        Private Class FloatingForm
            Inherits Form
            Public Sub New()
                FormBorderStyle = FormBorderStyle.None
                ShowInTaskbar = False
                StartPosition = FormStartPosition.Manual
                TopMost = True
                Size = New Size(600, 220)
            End Sub
            Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
                Get
                    Return True
                End Get
            End Property
            Protected Overrides ReadOnly Property CreateParams As CreateParams
                Get
                    Dim cp As CreateParams = MyBase.CreateParams
                    cp.ExStyle = cp.ExStyle Or &H8000000 ' WS_EX_NOACTIVATE
                    Return cp
                End Get
            End Property
        End Class

        Public Sub New()
            mForm = New FloatingForm
            mKeyboardControl.Dock = DockStyle.Fill
            mForm.Controls.Add(mKeyboardControl)
        End Sub

        Public ReadOnly Property KeyboardControl As KeyboardControl
            Get
                Return mKeyboardControl
            End Get
        End Property

        Public ReadOnly Property FloatingKeyboardForm As Form
            Get
                Return mForm
            End Get
        End Property

        Public Property FloatingLocation As Point
            Get
                Return mForm.Location
            End Get
            Set(value As Point)
                mForm.Location = value
            End Set
        End Property

        Public Property FloatingSize As Size
            Get
                Return mForm.Size
            End Get
            Set(value As Size)
                mForm.Size = value
            End Set
        End Property

        Public Property Renderer As Renderer
            Get
                Return mKeyboardControl.Renderer
            End Get
            Set(value As Renderer)
                mKeyboardControl.Renderer = value
            End Set
        End Property

        Public Property TouchEnabled As Boolean
            Get
                Return mKeyboardControl.TouchEnabled
            End Get
            Set(value As Boolean)
                mKeyboardControl.TouchEnabled = value
            End Set
        End Property

        Public Sub ShowKeyboard(owner As Control, style As TouchKeyboardStyle)
            Dim args As New CancelKeyboardEventArgs
            RaiseEvent KeyboardOpening(Me, args)
            If args.Cancel Then Return
            Dim ownerForm As Form = If(owner Is Nothing, Nothing, owner.FindForm())
            If style = TouchKeyboardStyle.Inline AndAlso ownerForm IsNot Nothing Then
                ' Inline: the keyboard docks at the bottom of the owner's form.
                mKeyboardControl.Dock = DockStyle.Bottom
                mKeyboardControl.Height = FloatingSize.Height
                ownerForm.Controls.Add(mKeyboardControl)
                mKeyboardControl.Visible = True
                Return
            End If
            If mKeyboardControl.Parent IsNot mForm Then
                mKeyboardControl.Dock = DockStyle.Fill
                mForm.Controls.Add(mKeyboardControl)
            End If
            If Not mForm.Visible Then
                If ownerForm IsNot Nothing AndAlso ownerForm IsNot mForm Then
                    mForm.Show(ownerForm)
                Else
                    mForm.Show()
                End If
            End If
        End Sub

        Public Sub HideKeyboard()
            Dim args As New CancelKeyboardEventArgs
            RaiseEvent KeyboardClosing(Me, args)
            If args.Cancel Then Return
            If mKeyboardControl.Parent IsNot mForm Then
                mKeyboardControl.Visible = False
            End If
            mForm.Hide()
        End Sub

        Private Sub mKeyboardControl_CloseRequested(sender As Object, e As EventArgs) Handles mKeyboardControl.CloseRequested
            HideKeyboard()
        End Sub

        Private Sub mKeyboardControl_SendingKey(sender As Object, e As KeyboardKeyCancelEventArgs) Handles mKeyboardControl.SendingKey
            RaiseEvent SendingKey(Me, e)
        End Sub

        Private Sub mKeyboardControl_KeySent(sender As Object, e As KeyboardKeyEventArgs) Handles mKeyboardControl.KeySent
            RaiseEvent KeySent(Me, e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                mForm.Dispose()
                mKeyboardControl.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

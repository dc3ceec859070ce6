' Builds three on-screen keyboard layouts for a DotNetBar Keyboard, applies a dark color table,
' and draws keys with a custom bordered renderer. CreateLayouts adds the layouts in a fixed order,
' so their position in kb.Layouts is lowercase first, then two capital/symbol variants. AddKeys
' turns each caption into SendKeys-style key info, escaping characters SendKeys would otherwise
' treat as modifiers. ThreeDRenderer chooses fonts from the shared FontInfoList by control width
' and chooses again on every resize. TurnOffCapsLock and the KeyboardBecomingvisible event are
' helpers for callers that show the keyboard.
Imports DevComponents.DotNetBar.Keyboard
Imports System.Windows.Forms
Imports System.Drawing
Imports Draderex.Utils.Common

''' <summary>
''' Define draderex keyboards
''' </summary>
Module draderexKeyboardStandardLayouts
    ''' <summary>
    ''' Close and Config send runs of {INS} as their key info, two versus four, so the sequences
    ''' differ from each other; the renderer colors these keys by caption, not by this text.
    ''' </summary>
    Public Const strClose As String = "{INS}{INS}"
    Public Const strConfig As String = "{INS}{INS}{INS}{INS}"
    ''' <summary>
    ''' In SendKeys syntax this presses Home, then Shift+End to select to the end of the line, then
    ''' Delete to remove the selection.
    ''' </summary>
    Private Const strClearCurrentField As String = "{HOME}+{END}{DEL}"
    ''' <summary>
    ''' A module event can only be raised inside the module, so outside code fires it through
    ''' RaiseEventKeyboardBecomingvisible.
    ''' </summary>
    Public Event KeyboardBecomingvisible(ByVal Sender As Object)

    ''' <summary>
    ''' keybd_event synthesizes a key press or release; dwFlags &amp;H2 marks a release.
    ''' </summary>
    Public Declare Unicode Sub keybd_event Lib "user32.dll" _
    (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Public Const KeyboardAspectFactor As Single = 0.33F

    Public Sub CreateLayouts(ByVal kb As Keyboard)
        Dim lo As LinearKeyboardLayout
        lo = New LinearKeyboardLayout
        AddKeys(lo, {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0"})
        ' Backspace is 14 units wide against 10 for each character key; the space bar below is 54.
        lo.AddKey("Backspace", "{BACKSPACE}", "", 14, 10)
        lo.AddLine()
        lo.AddSpace(4)
        AddKeys(lo, {"q", "w", "e", "r", "t", "y", "u", "i", "o", "p"})
        ' "+{TAB}" is Shift+Tab, which moves focus backwards.
        lo.AddKey("Bk Tab", "+{TAB}", "", 10, 10)
        lo.AddKey("Tab", "{TAB}")
        lo.AddLine()
        lo.AddSpace(8)
        AddKeys(lo, {"a", "s", "d", "f", "g", "h", "j", "k", "l", "'"})
        lo.AddKey("Enter", "{ENTER}", "", 17, 10)
        lo.AddLine()
        lo.AddSpace(4)
        lo.AddKey("Shift", "", "", 10, 10, KeyStyle.Default, 6, 7)
        AddKeys(lo, {"z", "x", "c", "v", "b", "n", "m", ",", ".", "?"})
        lo.AddKey("Shift", "", "", 10, 10, KeyStyle.Default, 6, 7)
        lo.AddLine()
        lo.AddSpace(4)
        lo.AddKey("Config", strConfig)
        lo.AddKey("&123", "", "", 10, 10, KeyStyle.Default, 3)
        lo.AddSpace(11)
        lo.AddKey(" ", Nothing, "", 54, 10)
        lo.AddKey("Clear", strClearCurrentField)
        lo.AddKey("<", "{LEFT}")
        lo.AddKey(">", "{RIGHT}")
        lo.AddKey("Close", strClose)
        kb.Layouts.Add(lo)

        lo = New LinearKeyboardLayout
        ' Same keys as the third layout, but every character key passes -2 as its layout argument
        ' instead of the default -1, and both Shift keys use KeyStyle.Down rather than
        ' DownMomentary.
        AddKeys(lo, {"!", "@", "#", "$", "%", "^", "&", "*", "(", ")"}, -2)
        lo.AddKey("Backspace", "{BACKSPACE}", "", 14, 10)
        lo.AddLine()
        lo.AddSpace(4)
        AddKeys(lo, {"Q", "W", "E", "R", "T", "Y", "U", "I", "O", "P"}, -2)
        lo.AddKey("Bk Tab", "+{TAB}", "", 10, 10)
        lo.AddKey("Tab", "{TAB}")
        lo.AddLine()
        lo.AddSpace(8)
        ' ControlChars.Quote supplies a double-quote key where the lowercase layout has a single
        ' quote.
        AddKeys(lo, {"A", "S", "D", "F", "G", "H", "J", "K", "L", ControlChars.Quote}, -2)
        lo.AddKey("Enter", "{ENTER}", "", 17, 10)
        lo.AddLine()
        lo.AddSpace(4)
        ' The renderer draws KeyStyle.Down keys sunken with the pressed fill and regular font.
        lo.AddKey("Shift", "", "", 10, 10, KeyStyle.Down, 5, 7)
        AddKeys(lo, {"Z", "X", "C", "V", "B", "N", "M", ";", ":", "!"}, -2)
        lo.AddKey("Shift", "", "", 10, 10, KeyStyle.Down, 5, 7)
        lo.AddLine()
        lo.AddSpace(4)
        lo.AddKey("Config", strConfig)
        lo.AddKey("&123", "", "", 10, 10, KeyStyle.Default, 3)
        lo.AddSpace(11)
        lo.AddKey(" ", Nothing, "", 54, 10)
        lo.AddKey("Clear", strClearCurrentField)
        lo.AddKey("<", "{LEFT}")
        lo.AddKey(">", "{RIGHT}")
        lo.AddKey("Close", strClose)
        kb.Layouts.Add(lo)


        'Symbole Layout Capital Case 
        lo = New LinearKeyboardLayout
        AddKeys(lo, {"!", "@", "#", "$", "%", "^", "&", "*", "(", ")"})
        lo.AddKey("Backspace", "{BACKSPACE}", "", 14, 10)
        lo.AddLine()
        lo.AddSpace(4)
        AddKeys(lo, {"Q", "W", "E", "R", "T", "Y", "U", "I", "O", "P"})
        lo.AddKey("Bk Tab", "+{TAB}", "", 10, 10)
        lo.AddKey("Tab", "{TAB}")
        lo.AddLine()
        lo.AddSpace(8)
        AddKeys(lo, {"A", "S", "D", "F", "G", "H", "J", "K", "L", ControlChars.Quote})
        lo.AddKey("Enter", "{ENTER}", "", 17, 10)
        lo.AddLine()
        lo.AddSpace(4)
        ' DownMomentary Shift keys get the DownKeysBrush fill and bold caption in the renderer,
        ' setting this layout apart visually from the previous one.
        lo.AddKey("Shift", "", "", 10, 10, KeyStyle.DownMomentary, 5)
        AddKeys(lo, {"Z", "X", "C", "V", "B", "N", "M", ";", ":", "!"})
        lo.AddKey("Shift", "", "", 10, 10, KeyStyle.DownMomentary, 5)
        lo.AddLine()
        lo.AddSpace(4)
        lo.AddKey("Config", strConfig)
        lo.AddKey("&123", "", "", 10, 10, KeyStyle.Default, 3)
        lo.AddSpace(11)
        lo.AddKey(" ", Nothing, "", 54, 10)
        lo.AddKey("Clear", strClearCurrentField)
        lo.AddKey("<", "{LEFT}")
        lo.AddKey(">", "{RIGHT}")
        lo.AddKey("Close", strClose)
        kb.Layouts.Add(lo)

    End Sub

    ''' <summary>
    ''' Adds one key of 10x10 units per caption in array order, with the caption as its text and the
    ''' escaped value as its key info.
    ''' </summary>
    Private Function AddKeys(ByVal lo As LinearKeyboardLayout, ByVal KeyInfo As String(), Optional ByVal NextLayout As Integer = -1)
        For Each k As String In KeyInfo
            Dim value As String
            Select Case k
                ' SendKeys reads these as Shift, Ctrl, Alt, Enter and grouping, so braces make
                ' them type literally; "%" becomes "{%}" and types a percent sign instead of
                ' pressing Alt.
                Case "+", "^", "%", "~", "(", ")"
                    value = "{" & k & "}"
                Case Else
                    value = k
            End Select
            lo.AddKey(k, value, "", 10, 10, KeyStyle.Default, NextLayout)
        Next
    End Function

    ''' <summary>
    ''' The renderer below reads brushes with matching names (BackgroundBrush, KeysBrush,
    ''' DownKeysBrush, ...) from its ColorTable.
    ''' </summary>
    Public Sub SetDraderexColors(ByVal KeyboardCtrl As KeyboardControl)
        ''Theme Draderex
        Dim c As VirtualKeyboardColorTable = New VirtualKeyboardColorTable()
        c.BackgroundColor = Color.Black
        c.DarkKeysColor = Color.FromArgb(55, 55, 55)
        c.KeysColor = Color.FromArgb(100, 100, 100)
        c.LightKeysColor = Color.Black
        c.PressedKeysColor = Color.FromArgb(188, 188, 188)
        c.TextColor = Color.White
        c.DownKeysColor = Color.White
        c.DownTextColor = Color.Black
        c.TopBarTextColor = Color.Black
        c.ToggleTextColor = Color.Black
        KeyboardCtrl.ColorTable = c
    End Sub

    ''' <summary>
    ''' Prevents CapsLock
    ''' </summary>
    Public Sub TurnOffCapsLock()
        ' Only acts when CapsLock is on, because the synthetic press toggles the state and would
        ' otherwise switch it on.
        If Control.IsKeyLocked(Keys.CapsLock) Then
            ''Turn off CapsLock Set Keyboard-LED
            keybd_event(System.Windows.Forms.Keys.CapsLock, &H3A, 0, 0)
            keybd_event(System.Windows.Forms.Keys.CapsLock, &H3A, &H2, 0)
        End If
    End Sub

    Public Sub RaiseEventKeyboardBecomingvisible(ByVal sender As Object)
        RaiseEvent KeyboardBecomingvisible(sender)
    End Sub



    ''' <summary>
    ''' Paints the keyboard with one-pixel borders, lighter on one pair of edges and darker on the
    ''' other, and holds the fonts and centered text format used for captions.
    ''' </summary>
    Public Class ThreeDRenderer
        Inherits Renderer

        ''' <summary>
        ''' WithEvents lets the Resize handler below follow the control's size.
        ''' </summary>
        Private WithEvents _KeyboardControl As KeyboardControl
        Private _Font As Font
        Private _BoldFont As Font
        Private _Format As StringFormat

        Public Sub New(KeyboardControl As KeyboardControl)
            _KeyboardControl = KeyboardControl
            ' The clone centers captions both ways without altering the shared GenericDefault
            ' instance.
            _Format = StringFormat.GenericDefault.Clone
            _Format.LineAlignment = StringAlignment.Center
            _Format.Alignment = StringAlignment.Center
            SetFont()
        End Sub


        Private Sub Resize(sender As System.Object, e As System.EventArgs) Handles _KeyboardControl.Resize
            SetFont()
        End Sub

        Private Sub SetFont()
            Dim MaxWidth As Integer
            Dim FontSizeToUse As Integer

            ' The width budget is 0.9% of the control width, converted to Integer; an 800-pixel
            ' control gives 7.2, stored as 7.
            MaxWidth = _KeyboardControl.Width * 0.009
            ' If no entry fits, the last list index is used; an empty list leaves this at -1.
            FontSizeToUse = Draderex.Utils.Common.FontInfoList.Count - 1
            For Each foI As FontInfo In Draderex.Utils.Common.FontInfoList
                If foI.CharSizeL.Width <= MaxWidth Then
                    ' The first entry in list order that fits wins, and its Index value is used to
                    ' read back from the list, so Index has to equal the entry's position.
                    FontSizeToUse = foI.Index
                    Exit For
                End If
            Next
            _Font = Draderex.Utils.Common.FontInfoList(FontSizeToUse).RegFontNL
            _BoldFont = Draderex.Utils.Common.FontInfoList(FontSizeToUse).BoldFontNlLrgr
        End Sub

        Public Overrides Sub DrawBackground(ByVal args As BackgroundRendererEventArgs)
            args.Graphics.FillRectangle(ColorTable.BackgroundBrush, args.Bounds)
        End Sub

        Public Overrides Sub DrawKey(ByVal args As KeyRendererEventArgs)
            Dim r As Rectangle = args.Bounds
            ' Held keys and toggled Shift styles draw sunken: dark top-left edges, light
            ' bottom-right.
            If args.IsDown OrElse args.Key.Style = KeyStyle.Down OrElse args.Key.Style = KeyStyle.DownMomentary Then
                Draw3DBorder(args.Graphics, r, ColorTable.DarkKeysBrush, ColorTable.LightKeysBrush)
                ' Shifting the fill by one pixel covers the right and bottom edge lines and nudges
                ' the caption, leaving only the dark top and left edges showing.
                r.Offset(1, 1)
                If args.Key.Style = KeyStyle.DownMomentary Then
                    args.Graphics.FillRectangle(ColorTable.DownKeysBrush, r)
                    args.Graphics.DrawString(args.Key.Caption, _BoldFont, ColorTable.ToggleTextBrush, r, _Format)
                Else
                    args.Graphics.FillRectangle(ColorTable.PressedKeysBrush, r)
                    args.Graphics.DrawString(args.Key.Caption, _Font, ColorTable.TextBrush, r, _Format)
                End If
            Else
                ' Close and Config are matched by caption, ignoring case, and get fixed red and
                ' green fills.
                Select Case args.Key.Caption.ToUpper
                    Case "CLOSE"
                        args.Graphics.FillRectangle(Brushes.DarkRed, r)
                    Case "CONFIG"
                        args.Graphics.FillRectangle(Brushes.DarkGreen, r)
                    Case Else
                        args.Graphics.FillRectangle(ColorTable.KeysBrush, r)
                End Select
                ' The border is drawn after the fill here, so all four edges stay visible in the
                ' raised style.
                Draw3DBorder(args.Graphics, r, ColorTable.LightKeysBrush, ColorTable.DarkKeysBrush)
                args.Graphics.DrawString(args.Key.Caption, _Font, ColorTable.TextBrush, r, _Format)
            End If
        End Sub

        Public Overrides Sub DrawTopBar(ByVal args As TopBarRendererEventArgs)
            ' No StringFormat is passed, so the top bar text starts at the top-left of its bounds.
            args.Graphics.DrawString(args.Text, _Font, ColorTable.TopBarTextBrush, args.Bounds)
        End Sub

        Public Overrides Sub DrawCloseButton(ByVal args As CloseButtonRendererEventArgs)
            ' The edge brushes swap while the button is held, switching between raised and sunken
            ' looks.
            Draw3DBorder(args.Graphics, args.Bounds, If(args.IsDown, ColorTable.DarkKeysBrush, ColorTable.LightKeysBrush), If(Not args.IsDown, ColorTable.DarkKeysBrush, ColorTable.LightKeysBrush))
            Dim r As Rectangle = args.Bounds
            ' The cross is inset 5 pixels per side, so 30x30 bounds give a 20x20 X.
            r.Inflate(-5, -5)
            Using p As Pen = New Pen(ColorTable.TextBrush, 2)
                args.Graphics.DrawLine(p, r.Left, r.Top, r.Right, r.Bottom)
                args.Graphics.DrawLine(p, r.Left, r.Bottom, r.Right, r.Top)
            End Using
        End Sub

        ''' <summary>
        ''' Draws one-pixel strips: light along the top and left, dark along the bottom and right;
        ''' callers pass the brushes reversed for a sunken look.
        ''' </summary>
        Private Shared Sub Draw3DBorder(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal light As Brush, ByVal dark As Brush)
            Dim BorderSize As Integer = 1
            g.FillRectangle(light, New Rectangle(bounds.Left, bounds.Top, bounds.Width, BorderSize))
            g.FillRectangle(light, New Rectangle(bounds.Left, bounds.Top, BorderSize, bounds.Height))
            g.FillRectangle(dark, New Rectangle(bounds.Left, bounds.Bottom - BorderSize, bounds.Width, BorderSize))
            g.FillRectangle(dark, New Rectangle(bounds.Right - BorderSize, bounds.Top, BorderSize, bounds.Height))
        End Sub
    End Class

End Module

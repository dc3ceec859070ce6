' Tracks a set of controls so that whichever one has focus is tinted light green and outlined in
' red, and gets its own back color back when focus leaves. AddControl stores each control in the
' dictionary, keyed by the control itself, with a snapshot of its back color, and wires its Enter
' and Leave events; forms also receive the one shared hint label. ControlEnter, ControlPaint and
' ControlLeave then run from those events and read the stored snapshot. OnClear unhooks the
' handlers and takes the label off forms before the entries are dropped.
Imports Draderex.Utils

Public Class FocusedControls
    Inherits System.Collections.DictionaryBase

    ''' <summary>
    ''' One label serves every registered form; a control has a single parent, so registering a
    ''' second form moves the label onto that form.
    ''' </summary>
    Private mLabel As New Label

#Region "New"
    Public Sub New()
        With mLabel
            .BackColor = Color.LightYellow
            .ForeColor = Color.Red
            .BorderStyle = BorderStyle.FixedSingle
            .AutoSize = True
        End With
    End Sub
#End Region

#Region "AddControl"
    ''' <summary>
    ''' Returns the same control so calls can be chained. A control already in the dictionary makes
    ''' Add throw; that is caught and shown, no handlers are attached, and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function AddControl(ByVal Ctl As Control) As Control
        Try
            Dim ctlStuff As New ControlStuff(Ctl)
            ' The key is the control instance itself, so ControlEnter and ControlLeave can look up
            ' the entry directly from the event sender.
            Me.Dictionary.Add(Ctl, ctlStuff)
            If TypeOf Ctl Is Form Then
                Ctl.Controls.Add(mLabel)
            End If
            AddHandler Ctl.Enter, AddressOf ControlEnter
            AddHandler Ctl.Leave, AddressOf ControlLeave
            Return Ctl
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in AddControl.", ex)
        Finally
        End Try
    End Function
#End Region

#Region "OnClear"
    ''' <summary>
    ''' DictionaryBase calls OnClear before it empties its inner dictionary, so the entries can
    ''' still be enumerated here to unhook each control and remove the label from forms.
    ''' </summary>
    Protected Overrides Sub OnClear()
        Dim de As DictionaryEntry
        MyBase.OnClear()
        Try
            Dim IDict As IDictionaryEnumerator
            IDict = GetEnumerator()
            Do While IDict.MoveNext()
                de = CType(IDict.Current, DictionaryEntry)
                Dim ctlStuff As ControlStuff = CType(de.Value, ControlStuff)
                If TypeOf ctlStuff.Ctl Is Form Then ctlStuff.Ctl.Controls.Remove(mLabel)
                RemoveHandler ctlStuff.Ctl.Enter, AddressOf ControlEnter
                RemoveHandler ctlStuff.Ctl.Leave, AddressOf ControlLeave
            Loop
        Catch ex As System.Exception
            GarreFenDlg.ShowError("An exception occurred in OnClear.", ex)
        End Try
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Every registered control gets the green tint and red outline on focus. Only buffer controls
    ''' that have a parent also refresh the stored color and show the label with tab index, field
    ''' position and read-only state.
    ''' </summary>
    Private Sub ControlEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control = CType(sender, Control)

        Try
            'if this is a draderexControl print draderex info
            If TypeOf ctl Is SoltaVel.iDraderexBufferControl Then
                Dim parent As Control
                If ctl.Parent IsNot Nothing Then
                    parent = ctl.Parent
                    ' The color is captured again on each entry, so ControlLeave restores the
                    ' control's current color rather than the one it had when it was registered.
                    CType(Me.Dictionary.Item(ctl), ControlStuff).BackColor = ctl.BackColor
                    Dim placeString As String = "TabIndex: " & ctl.TabIndex & ", draderexFieldPosition: " & CType(ctl, SoltaVel.iDraderexBufferControl).draderexFieldPosition & ", draderexReadonly: " & ReadonlyOf(CType(ctl, SoltaVel.iDraderexBufferControl))
                    mLabel.Text = placeString
                    ' Converts to the grandparent's coordinates by adding the parent's offset. A
                    ' field at Left 30 in a panel at Left 100 puts the label at 130. A parent that
                    ' is the form itself adds no offset.
                    Dim offsetX As Integer = 0
                    Dim offsetY As Integer = 0
                    If Not TypeOf parent Is Form Then
                        offsetX = parent.Left
                        offsetY = parent.Top
                    End If
                    mLabel.Left = ctl.Left + offsetX
                    ' Keeps the label inside the parent's right edge. With a parent width of 300,
                    ' a label width of 120 and a computed Left of 250, the right edge would be
                    ' 370, so Left becomes 180.
                    If mLabel.Left + mLabel.Width > parent.Width Then mLabel.Left = parent.Width - mLabel.Width
                    ' Sits the label just above the control: a field at Top 50 with a 20-pixel
                    ' label puts the label at Top 30.
                    mLabel.Top = ctl.Top - mLabel.Height + offsetY
                    mLabel.Show()
                    ' Raises the label above any sibling controls that overlap it.
                    mLabel.BringToFront()
                End If
            End If

            ' The tint must come after the snapshot above, or LightGreen would be stored and then
            ' restored on leave.
            CType(sender, Control).BackColor = System.Drawing.Color.LightGreen
            Call ControlPaint(CType(sender, Control))
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in ControlEnter.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the stored color, then invalidates the parent area around the control, padded by 5
    ''' pixels on each side. That area covers the red outline ControlPaint drew 2 pixels outside the
    ''' control, so the parent repaints over it.
    ''' </summary>
    Private Sub ControlLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control
        Dim ctlStuff As ControlStuff

        Try
            ctl = CType(sender, Control)
            ctlStuff = CType(Me.Dictionary.Item(ctl), ControlStuff)
            ctl.BackColor = ctlStuff.BackColor

            If Not (ctl.Parent Is Nothing) Then
                Dim r As Drawing.Rectangle = New Drawing.Rectangle(ctlStuff.Ctl.Left - 5, ctlStuff.Ctl.Top - 5, ctlStuff.Ctl.Width + 10, ctlStuff.Ctl.Height + 10)
                ctl.Parent.Invalidate(r)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception occurred in ControlLeave.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Draws on the parent's surface through CreateGraphics, so the outline is not part of normal
    ''' painting and vanishes on the next repaint of that area. The Graphics is disposed in Finally
    ''' even if drawing fails.
    ''' </summary>
    Private Sub ControlPaint(ByVal ctl As Control)
        Dim g As Graphics = Nothing
        Dim ctlParent As Control

        Try
            If Not ctl.Parent Is Nothing Then
                ctlParent = CType(ctl.Parent, Control)
                g = ctlParent.CreateGraphics()
                g.DrawRectangle(Pens.Red, ctl.Left - 2, ctl.Top - 2, ctl.Width + 2, ctl.Height + 2)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ControlPaint.", ex)
        Finally
            If g Is Nothing = False Then
                g.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region "ControlStuff"
    ''' <summary>
    ''' Entry for one control: the control and the back color to restore when it loses focus.
    ''' </summary>
    Private Class ControlStuff
        Private mControl As Control
        Private mBackColor As Color

        Public Sub New(ByVal Ctl As Control)
            Try
                mControl = Ctl
                mBackColor = Ctl.BackColor
            Catch ex As Exception
                GarreFenDlg.ShowError("An exception occurred in ControlStuff.New.", ex)
            End Try
        End Sub

        Public Property Ctl() As Control
            Get
                Ctl = mControl
            End Get
            Set(ByVal Value As Control)
                mControl = Value
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                BackColor = mBackColor
            End Get
            Set(ByVal Value As Color)
                mBackColor = Value
            End Set
        End Property
    End Class

#End Region

End Class

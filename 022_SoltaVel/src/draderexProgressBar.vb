' A user control that shows a progress bar with an optional Cancel button inside a bordered panel,
' and mirrors its state in a fixed-width text buffer exchanged through iDraderexBufferControl.
' Setting draderexTextBuffer picks the old or new layout from the second character and calls
' FromTextBuffer to apply range, value, style and flags. Property setters and the Cancel click
' call ToTextBuffer to write the state back in that same layout. LayoutChildren places the button
' and bar by cancel location and visibility flags, scaling from design-time bounds that
' OnLocationChanged and OnResize record in design mode. A one-second timer exists only while auto
' increment is on and steps the bar toward Maximum.
Option Explicit On
Option Strict On

Imports Draderex.Utils.cUtils
Imports System.ComponentModel.Design
Imports Draderex.Utils
Imports System.Configuration
Imports Main
Imports System.Text
Imports System.ComponentModel
Imports System.Xml.XPath

Public Class draderexProgressBar
    Inherits System.Windows.Forms.UserControl
    Implements iDraderexBufferControl

    ''' <summary>
    ''' Length of the old buffer layout: two Y/N flags, three nine-digit numbers, then cancelled and
    ''' visible flags (1+1+27+1+1). FromTextBuffer accepts anything of at least this minus 2, i.e.
    ''' 29 characters, which covers the highest index either layout reads.
    ''' </summary>
    Private Const RequiredTextBufferLength As Integer = 31
    ''' <summary>
    ''' Length of the new layout written by ToTextBuffer: a visible flag, three nine-digit numbers,
    ''' a style letter and a cancelled flag (1+27+1+1).
    ''' </summary>
    Private Const RequiredTextBufferLengthNew As Integer = 30

#Region " Property Variables"
    ''' <summary>
    ''' Chooses which layout ToTextBuffer writes and FromTextBuffer reads; the draderexTextBuffer
    ''' setter sets it from the incoming text, so the buffer goes back out in the layout it came in.
    ''' </summary>
    Private mUseNewBufferLayout As Boolean = True
    Private mblnAllowCancel As Boolean = True
    Private mblnAllowProgressBar As Boolean = True
    Private mblnAllowAutoIncrement As Boolean = False
    ''' <summary>
    ''' True only from the Cancel click until its ProcessControl event has been raised, so Cancelled
    ''' and the buffer's cancelled flag read True or Y only while handlers of that event run.
    ''' </summary>
    Private mblnUserCancelled As Boolean = False
    ''' <summary>
    ''' Set in OnCreateControl to the bar's height as a fraction of the control's height.
    ''' </summary>
    Private msngProgressBarHeightScale As Single
    ''' <summary>
    ''' Raised at the start of FromTextBuffer and lowered in its Finally block; no other code here
    ''' sets it.
    ''' </summary>
    Private mblnProgrammaticChange As Boolean = False
#End Region

    Enum CancelButtonLocation
        Left = 1
        Right = 2
        Bottom = 3
    End Enum

    ''' <summary>
    ''' Declared WithEvents so mTimer_Tick is wired through Handles; it stays Nothing until
    ''' CreateTimer runs and goes back to Nothing in DestroyTimer.
    ''' </summary>
    Private WithEvents mTimer As Timer
    ''' <summary>
    ''' Set by DestroyTimer and cleared by CreateTimer; ElapsedEventHandler checks it so a callback
    ''' arriving after teardown does not touch the bar.
    ''' </summary>
    Private mTimerDestroyed As Boolean
    ''' <summary>
    ''' Right has the value 2, matching DefaultValue(2) on draderexCancelLocation.
    ''' </summary>
    Private mCancelButtonLocation As CancelButtonLocation = draderexProgressBar.CancelButtonLocation.Right
    ''' <summary>
    ''' Button width at design scale; LayoutChildren multiplies it by the horizontal scale.
    ''' </summary>
    Private mCancelButtonDefaultWidth As Integer = 52
    ''' <summary>
    ''' Base point size that LayoutChildren scales to get the button font; 8.25 is the WinForms
    ''' default font size.
    ''' </summary>
    Private mOriginalFontSize As Single = 8.25

#Region " Property Procedures"
    ''' <summary>
    ''' Reads True only inside ProcessControl handlers raised by the Cancel click, because the click
    ''' clears the flag right after raising the event.
    ''' </summary>
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Cancelled = mblnUserCancelled
        End Get
    End Property

    ''' <summary>
    ''' Passes straight through to the inner ProgressBar; ToTextBuffer records it as A, B or C in
    ''' the new layout only.
    ''' </summary>
    Public Property draderexProgressBarStyle() As ProgressBarStyle
        Get
            draderexProgressBarStyle = mProgressBar.Style
        End Get
        Set(ByVal Value As ProgressBarStyle)
            mProgressBar.Style = Value
        End Set
    End Property

    Private mButtonsBackColor As Color
    Public Property ButtonsBackColor() As Color
        Get
            Return mButtonsBackColor
        End Get
        Set(ByVal value As Color)
            mButtonsBackColor = value
            ' Only Buttons that are direct children of mPanel at the time of the set are
            ' recolored; the color is kept in mButtonsBackColor but not reapplied to buttons added
            ' later.
            For Each c As Control In Me.mPanel.Controls
                If TypeOf c Is Button Then
                    c.BackColor = value
                End If
            Next c
        End Set
    End Property

    Private mButtonsForeColor As Color
    Public Property ButtonsForeColor() As Color
        Get
            Return mButtonsForeColor
        End Get
        Set(ByVal value As Color)
            mButtonsForeColor = value
            For Each c As Control In Me.mPanel.Controls
                If TypeOf c Is Button Then
                    c.ForeColor = value
                End If
            Next c
        End Set
    End Property

    <DefaultValue(True), Browsable(True), Description("If True, the Cancel button is made visible. When True the draderexAllowProgressBar can be set to False to use this control as a Cancel Button only control.")> _
    Public Property draderexAllowCancel() As Boolean
        Get
            draderexAllowCancel = mblnAllowCancel
        End Get
        Set(ByVal Value As Boolean)
            ' Setting the current value again is ignored, so no layout pass or buffer rewrite
            ' happens.
            If mblnAllowCancel <> Value Then
                mblnAllowCancel = Value
                LayoutChildren()
                If mblnProgrammaticChange = False Then
                    ' A change made from outside the buffer is written back so draderexTextBuffer
                    ' reflects the new flag.
                    ToTextBuffer()
                Else
                    Refresh()
                End If
            End If
        End Set
    End Property

    <DefaultValue(True), Browsable(True), Description("If True the Progress Bar is made visible. Setting this property False and the draderexAllowCancel to True will show only a Cancel Button.")> _
    Public Property draderexAllowProgressBar() As Boolean
        Get
            draderexAllowProgressBar = mblnAllowProgressBar
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike the other draderexAllow setters there is no equality check, so every set lays
            ' out again and rewrites or refreshes.
            mblnAllowProgressBar = Value
            LayoutChildren()
            If mblnProgrammaticChange = False Then
                ToTextBuffer()
            Else
                Refresh()
            End If
        End Set
    End Property

    <DefaultValue(True), Browsable(True), Description("If True, the progress bar value will be automatically incremented every second.")> _
    Public Property draderexAllowAutoIncrement() As Boolean
        Get
            draderexAllowAutoIncrement = mblnAllowAutoIncrement
        End Get
        Set(ByVal Value As Boolean)
            If mblnAllowAutoIncrement <> Value Then
                mblnAllowAutoIncrement = Value
                If mblnAllowAutoIncrement = True Then
                    ' CreateTimer does nothing when a timer already exists, so turning this on
                    ' twice never starts two timers.
                    CreateTimer()
                Else
                    DestroyTimer()
                    With mProgressBar
                        ' Turning auto increment off stops the timer and rewinds the bar so
                        ' counting restarts from Minimum next time.
                        .Value = .Minimum
                    End With
                End If
                If mblnProgrammaticChange = False Then
                    ToTextBuffer()
                Else
                    Refresh()
                End If
            End If
        End Set
    End Property

    <Browsable(True), DefaultValue(BorderStyle.FixedSingle), Description("The border style on the inside edge (Panel).")> _
    Public Property draderexBorderStyle() As BorderStyle
        Get
            draderexBorderStyle = mPanel.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            If mPanel.BorderStyle <> Value Then
                mPanel.BorderStyle = Value
                ' The border width changes the panel's client area, so the children are laid out
                ' again.
                LayoutChildren()
                Refresh()
            End If
        End Set
    End Property

    <Description("The location of the cancel button."), Browsable(True), DefaultValue(2)> _
    Public Property draderexCancelLocation() As CancelButtonLocation
        Get
            draderexCancelLocation = mCancelButtonLocation
        End Get
        Set(ByVal Value As CancelButtonLocation)
            If mCancelButtonLocation <> Value Then
                mCancelButtonLocation = Value
                Try
                    LayoutChildren()
                    Refresh()
                Catch ex As Exception
                    ' Errors from this layout pass are shown with the DevExpress message box
                    ' rather than GarreFenDlg.ShowError.
                    DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "SoltaVel Error", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                End Try
            End If
        End Set
    End Property

#End Region

#Region " Private Methods"
    ''' <summary>
    ''' Sizes and places the button and bar inside mPanel for the current mode, scaling from
    ''' draderexOriginalDimensions, the design-time bounds. Example: a control designed at 168x72 and
    ''' now 336x108 gives dblScaleX 2 and dblScaleY 1.5. The button becomes 104 wide and, with a
    ''' DpiScaleDownFactor of 1, its font becomes 8.25 x 1.5 = 12.375 points.
    ''' </summary>
    Private Sub LayoutChildren()
        ' Suspends layout events while several child bounds change, so anchoring does not react to
        ' each intermediate size.
        SuspendLayout()
        Dim sngFontScale As Single
        Dim dblScaleX As Double
        Dim dblScaleY As Double
        Dim padding As Integer = 5
        Try
            ' An Integer compared with Nothing is compared with 0; with no design-time bounds
            ' recorded there is nothing to scale from, so layout is skipped.
            If draderexOriginalDimensions.Width = Nothing AndAlso draderexOriginalDimensions.Height = Nothing Then
                Exit Sub
            End If
            ' The panel always fills the client area, and every child position below is computed
            ' from mPanel.ClientSize.
            mPanel.Size = ClientSize
            Dim sz As Drawing.Size = mPanel.Size
            Dim uc As Drawing.Size
            Dim borderSize As Drawing.Size
            Select Case mPanel.BorderStyle
                Case BorderStyle.None
                    With borderSize
                        .Width = 0
                        .Height = 0
                    End With
                Case BorderStyle.FixedSingle
                    borderSize = SystemInformation.BorderSize
                Case BorderStyle.Fixed3D
                    borderSize = SystemInformation.Border3DSize
            End Select
            uc = sz - borderSize
            uc = uc - borderSize
            ' The / operator on Integers yields a Double in VB, so a control at half its design
            ' width gives 0.5, not 0.
            dblScaleX = CType(Width / draderexOriginalDimensions.Width, Double)
            If dblScaleX < 0 Then
                dblScaleX = CType(draderexOriginalDimensions.Width / Width, Double)
            End If

            dblScaleY = CType(Height / draderexOriginalDimensions.Height, Double)
            If dblScaleY < 0 Then
                dblScaleY = CType(draderexOriginalDimensions.Height / Height, Double)
            End If

            ' The smaller ratio drives the font so the looser direction cannot enlarge text past
            ' what the tighter one allows. Example with a DpiScaleDownFactor of 1: scale 0.25
            ' gives 8.25 x 0.25 = 2.06 points, which the next line raises to the floor of 3.
            Dim scale = If(dblScaleX < dblScaleY, dblScaleX, dblScaleY)
            sngFontScale = CType(mOriginalFontSize * Draderex.Utils.cUtils.DpiScaleDownFactor * scale, Single)
            If sngFontScale < 3 Then sngFontScale = 3

            ' Three modes follow: both visible, Cancel button only, or progress bar only; the
            ' cancel location matters only in the first.
            If mblnAllowCancel And mblnAllowProgressBar Then
                'Layout for a cancel button and progress bar.
                Select Case mCancelButtonLocation
                    Case CancelButtonLocation.Left
                        With mbtnCancel
                            .Anchor = CType(AnchorStyles.Right Or AnchorStyles.Top, AnchorStyles)
                            .Left = padding
                            .Top = padding
                            .Width = CType(mCancelButtonDefaultWidth * dblScaleX, Integer)
                            .Height = mPanel.ClientSize.Height - (padding * 2)
                            ' When the height matches the design height, the button keeps whatever
                            ' font it already has.
                            If dblScaleY <> 1 Then
                                mbtnCancel.Font = New Drawing.Font(mbtnCancel.Font.FontFamily, sngFontScale, mbtnCancel.Font.Style, Drawing.GraphicsUnit.Point)
                            End If
                            .Visible = True
                            .Enabled = True
                        End With

                        With mProgressBar
                            .Anchor = CType((AnchorStyles.Left Or AnchorStyles.Top), AnchorStyles)
                            ' The bar starts one padding right of the button and stretches to one
                            ' padding from the panel's right edge.
                            .Left = mbtnCancel.Right + padding
                            .Top = padding
                            .Width = mPanel.ClientSize.Width - .Left - padding
                            .Height = mPanel.ClientSize.Height - (padding * 2)
                            .Visible = True
                            .Enabled = True
                        End With

                    Case CancelButtonLocation.Right
                        With mbtnCancel
                            .Anchor = CType((AnchorStyles.Right Or AnchorStyles.Top), AnchorStyles)
                            .Width = CType(mCancelButtonDefaultWidth * dblScaleX, Integer)
                            ' Example: a panel client width of 200 and a button width of 52 give
                            ' Left = 200 - 52 - 5 = 143.
                            .Left = mPanel.ClientSize.Width - .Width - padding
                            .Top = padding
                            .Height = mPanel.ClientSize.Height - (padding * 2)
                            If dblScaleY <> 1 Then
                                mbtnCancel.Font = New Drawing.Font(mbtnCancel.Font.FontFamily, sngFontScale, mbtnCancel.Font.Style, Drawing.GraphicsUnit.Point)
                            End If
                            .Visible = True
                            .Enabled = True
                        End With

                        With mProgressBar
                            .Anchor = CType((AnchorStyles.Left Or AnchorStyles.Top), AnchorStyles)
                            .Left = padding
                            .Top = padding
                            ' Continuing that example, the bar width is 143 - 10 = 133, so with
                            ' Left 5 it ends at 138, leaving 5 pixels before the button.
                            .Width = mbtnCancel.Left - (padding * 2)
                            .Height = mPanel.ClientSize.Height - (padding * 2)
                            .Visible = True
                        End With
                    Case CancelButtonLocation.Bottom
                        With mProgressBar
                            .Anchor = CType((AnchorStyles.Left Or AnchorStyles.Top), AnchorStyles)
                            .Left = padding
                            .Top = padding
                            .Width = CInt(mPanel.ClientSize.Width - (padding * 1.5))
                            ' The bar and the button each get half the panel height. Example: a
                            ' client height of 40 gives 40 / 2 - 7.5 = 12.5, which CInt rounds
                            ' half to even, giving 12.
                            .Height = CInt((mPanel.ClientSize.Height / 2) - (padding * 1.5))
                            .Visible = True
                        End With

                        With mbtnCancel
                            .Anchor = CType((AnchorStyles.Bottom), AnchorStyles)
                            .Left = CInt((mPanel.ClientSize.Width - .Width) / 2)
                            .Width = CType(mCancelButtonDefaultWidth * dblScaleX, Integer)
                            ' The button sits one padding below the bar: a bar at Top 5 with
                            ' Height 12 puts it at 22.
                            .Top = mProgressBar.Bottom + padding
                            .Height = CInt((mPanel.ClientSize.Height / 2) - (padding * 1.5))
                            If dblScaleY <> 1 Then
                                mbtnCancel.Font = New Drawing.Font(mbtnCancel.Font.FontFamily, sngFontScale, mbtnCancel.Font.Style, Drawing.GraphicsUnit.Point)
                            End If
                            .Visible = True
                        End With
                End Select
            ElseIf mblnAllowCancel And Not mblnAllowProgressBar Then
                'Only cancel button visible.
                With mbtnCancel
                    ' The button fills the panel less one padding per side; the centering below
                    ' then places it at Left 5 and Top 5.
                    .Width = mPanel.ClientSize.Width - (padding * 2)
                    .Height = mPanel.ClientSize.Height - (padding * 2)
                    .Left = CInt((mPanel.ClientSize.Width - .Width) / 2)
                    .Top = CInt((mPanel.ClientSize.Height - .Height) / 2)
                    If dblScaleY <> 1 Then
                        mbtnCancel.Font = New Drawing.Font(mbtnCancel.Font.FontFamily, sngFontScale, mbtnCancel.Font.Style, Drawing.GraphicsUnit.Point)
                    End If
                    .Visible = True
                    ' The bar is hidden rather than resized, so its range and value remain if it
                    ' is shown again.
                    mProgressBar.Visible = False
                End With
            Else
                'Only progress bar visible.
                mbtnCancel.Visible = False
                With mProgressBar
                    .Anchor = CType((AnchorStyles.Left Or AnchorStyles.Top), AnchorStyles)
                    .Left = padding
                    .Top = padding
                    .Width = mPanel.ClientSize.Width - (padding * 2)
                    .Height = mPanel.ClientSize.Height - (padding * 2)
                    .Visible = True
                End With
            End If
            ResumeLayout()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.LayoutChildren.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Example of the new layout: visible, range 0 to 100, value 50, Continuous style, not
    ''' cancelled gives Y000000000000000100000000050CN, 30 characters.
    ''' </summary>
    Private Sub ToTextBuffer()
        'This subroutine will update the text buffer with the state
        'of all of this controls properties.
        Dim stbTextBuffer As New Text.StringBuilder
        Try
            If mUseNewBufferLayout Then
                ' Visible comes first in the new layout, so for a non-negative Minimum the second
                ' character is a digit, which is how the draderexTextBuffer setter recognizes this
                ' layout.
                stbTextBuffer.Append(CType(IIf(Me.Visible = True, "Y", "N"), String))
                With mProgressBar
                    stbTextBuffer.Append(ValueToBuffer(.Minimum))
                    stbTextBuffer.Append(ValueToBuffer(.Maximum))
                    stbTextBuffer.Append(ValueToBuffer(.Value))
                End With
                ' ProgressBarStyle has exactly these three members, so one style letter is always
                ' appended.
                Select Case draderexProgressBarStyle
                    Case Windows.Forms.ProgressBarStyle.Marquee
                        stbTextBuffer.Append("A")
                    Case Windows.Forms.ProgressBarStyle.Blocks
                        stbTextBuffer.Append("B")
                    Case Windows.Forms.ProgressBarStyle.Continuous
                        stbTextBuffer.Append("C")
                End Select
                stbTextBuffer.Append(IIf(mblnUserCancelled = True, "Y", "N"))
                mstrTextBuffer = stbTextBuffer.ToString
            Else
                ' The old layout opens with two Y/N flags, so its second character is a letter,
                ' which the draderexTextBuffer setter uses to tell it apart.
                stbTextBuffer.Append(CType(IIf(mblnAllowCancel = True, "Y", "N"), String))
                stbTextBuffer.Append(CType(IIf(mblnAllowAutoIncrement = True, "Y", "N"), String))
                With mProgressBar
                    stbTextBuffer.Append(ValueToBuffer(.Minimum))
                    stbTextBuffer.Append(ValueToBuffer(.Maximum))
                    stbTextBuffer.Append(ValueToBuffer(.Value))
                End With
                stbTextBuffer.Append(IIf(mblnUserCancelled = True, "Y", "N"))
                stbTextBuffer.Append(IIf(Me.Visible = True, "Y", "N"))
                mstrTextBuffer = stbTextBuffer.ToString
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.ToTextBuffer.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies mstrTextBuffer to the control; the draderexTextBuffer setter calls it after choosing
    ''' the layout.
    ''' </summary>
    Private Sub FromTextBuffer()
        Try
            Dim intValue As Integer
            ' While this flag is True, the draderexAllow* setters only Refresh and do not call
            ' ToTextBuffer, so reading the buffer does not rewrite it partway through. The Finally
            ' block clears the flag even if parsing throws.
            mblnProgrammaticChange = True
            ' Re-enables a visible Cancel button that the Cancel click disabled, so each buffer
            ' from the host rearms it.
            If mbtnCancel.Visible Then mbtnCancel.Enabled = True
            ' Anything shorter than 29 characters, the least either layout needs, hides the
            ' control and resets the bar to 0..100 at 0 with Continuous style.
            If mstrTextBuffer.Length < RequiredTextBufferLength - 2 Then
                Me.Visible = False
                With mProgressBar
                    .Minimum = 0
                    .Maximum = 100
                    .Value = 0
                End With
                draderexProgressBarStyle = ProgressBarStyle.Continuous
            Else
                If mUseNewBufferLayout Then
                    Me.Visible = CType(IIf(mstrTextBuffer(0) = "Y"c, True, False), Boolean)
                    With mProgressBar
                        ' Offsets follow ToTextBuffer's new layout: flag at 0, Minimum at 1,
                        ' Maximum at 10, Value at 19, style letter at 28.
                        .Minimum = ValueFromBuffer(mstrTextBuffer.Substring(1, 9))
                        .Maximum = ValueFromBuffer(mstrTextBuffer.Substring(10, 9))
                        intValue = ValueFromBuffer(mstrTextBuffer.Substring(19, 9))
                        ' ProgressBar.Value throws ArgumentOutOfRangeException outside
                        ' Minimum..Maximum, so the parsed value is clamped first; 150 with a
                        ' Maximum of 100 becomes 100.
                        If intValue < .Minimum Then
                            .Value = .Minimum
                        ElseIf intValue > .Maximum Then
                            .Value = .Maximum
                        Else
                            .Value = intValue
                        End If
                    End With
                    Dim s As String
                    s = mstrTextBuffer.Substring(28, 1)
                    If s = "A" Then
                        draderexProgressBarStyle = ProgressBarStyle.Marquee
                    ElseIf s = "B" Then
                        draderexProgressBarStyle = ProgressBarStyle.Blocks
                    ElseIf s = "C" Then
                        draderexProgressBarStyle = ProgressBarStyle.Continuous
                    Else
                        ' An unrecognized style letter falls back to Marquee.
                        draderexProgressBarStyle = ProgressBarStyle.Marquee
                    End If
                Else
                    ' Old layout flags go through the public setters so layout and the timer
                    ' follow them; enabling auto increment here creates the timer.
                    draderexAllowCancel = CType(IIf(mstrTextBuffer(0) = "Y"c, True, False), Boolean)
                    draderexAllowAutoIncrement = CType(IIf(mstrTextBuffer(1) = "Y"c, True, False), Boolean)
                    With mProgressBar
                        ' Offsets follow the old layout: two flags at 0 and 1, then Minimum at 2,
                        ' Maximum at 11, Value at 20.
                        .Minimum = ValueFromBuffer(mstrTextBuffer.Substring(2, 9))
                        .Maximum = ValueFromBuffer(mstrTextBuffer.Substring(11, 9))
                        intValue = ValueFromBuffer(mstrTextBuffer.Substring(20, 9))
                        If intValue < .Minimum Then
                            .Value = .Minimum
                        ElseIf intValue > .Maximum Then
                            .Value = .Maximum
                        Else
                            .Value = intValue
                        End If
                    End With
                End If
            End If
            Refresh()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.FromTextBuffer.", ex)
        Finally
            mblnProgrammaticChange = False
        End Try
    End Sub

    Private Function ValueToBuffer(ByVal intValue As Integer) As String
        ' Pads to nine digits, so 50 becomes 000000050 and each number fills a fixed
        ' nine-character slot.
        Return intValue.ToString("000000000")
    End Function

    Private Function ValueFromBuffer(ByVal strValue As String) As Integer
        Dim int As Integer
        ' Integer.TryParse leaves the result at 0 when the text is not a number, so a malformed
        ' slot reads as 0 instead of throwing.
        Integer.TryParse(strValue, int)
        Return int
    End Function

    ''' <summary>
    ''' Ticks arrive every 1000 ms on the UI thread through mTimer_Tick.
    ''' </summary>
    Private Sub CreateTimer()
        Try
            If mTimer Is Nothing Then
                mTimerDestroyed = False
                mTimer = New Timer
                With mTimer
                    .Interval = 1000
                    .Start()
                End With
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.CreateTimer.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets mTimerDestroyed before stopping, so the flag is already up for any callback in
    ''' progress; disposing and clearing mTimer lets CreateTimer build a fresh one.
    ''' </summary>
    Private Sub DestroyTimer()
        Try
            mTimerDestroyed = True
            If Not mTimer Is Nothing Then
                With mTimer
                    .Stop()
                    .Dispose()
                End With
                mTimer = Nothing
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.DestroyTimer.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a state object as a thread-pool callback would, and uses Invoke, which waits until
    ''' ElapsedEventUIThreadHandler has run on mProgressBar's thread.
    ''' </summary>
    Private Sub ElapsedEventHandler(ByVal state As Object)
        Try
            If mTimerDestroyed = False Then
                mProgressBar.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf ElapsedEventUIThreadHandler))
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.ElapsedEventHandler.", ex)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        Try
            With mProgressBar
                ' Steps by one per tick and stops at Maximum; with range 0..100 starting at 0 the
                ' bar is full after 100 ticks, about 100 seconds, while the timer keeps running.
                If .Value < .Maximum Then
                    .Value += 1
                    .Refresh()
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An exception has occurred in draderexProgressBar.mTimer_Tick.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same increment as mTimer_Tick, for calls marshaled from ElapsedEventHandler.
    ''' </summary>
    Private Sub ElapsedEventUIThreadHandler()
        Try
            With mProgressBar
                If .Value < .Maximum Then
                    .Value += 1
                    .Refresh()
                End If
            End With
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.ElapsedEventUIThreadHandler.", ex)
        End Try
    End Sub
#End Region

#Region "draderexStarterSet Properties and Methods"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexColumn() As Integer Implements iDraderexBufferControl.draderexColumn
        Get
            draderexColumn = mColumn
        End Get
        Set(ByVal Value As Integer)
            mColumn = Value
        End Set
    End Property

    Private mColumn As Integer

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexFieldChanged() As Boolean Implements iDraderexBufferControl.draderexFieldChanged
        Get
            draderexFieldChanged = mFieldChanged
        End Get
        Set(ByVal Value As Boolean)
            mFieldChanged = Value
        End Set
    End Property

    Private mFieldChanged As Boolean
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexHasError() As Boolean Implements iDraderexBufferControl.draderexHasError
        Get
            draderexHasError = mHasError
        End Get
        Set(ByVal Value As Boolean)
            mHasError = Value
        End Set
    End Property

    Private mHasError As Boolean
    Public Property draderexKeyableScreens() As String Implements iDraderexBufferControl.draderexKeyableScreens
        Get
            draderexKeyableScreens = mKeyableScreens
        End Get
        Set(ByVal Value As String)
            mKeyableScreens = Value
        End Set
    End Property

    Private mKeyableScreens As String

    Public Property draderexName() As String Implements iDraderexBufferControl.draderexName
        Get
            draderexName = mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Private mName As String

    Public Property draderexNumber() As Integer Implements iDraderexBufferControl.draderexNumber
        Get
            draderexNumber = mNumber
        End Get
        Set(ByVal Value As Integer)
            mNumber = Value
        End Set
    End Property

    Private mNumber As Integer
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexOriginalDimensions() As Rectangle Implements iDraderexBufferControl.draderexOriginalDimensions
        Get
            draderexOriginalDimensions = mOriginalDimensions
        End Get
        Set(ByVal Value As Rectangle)
            mOriginalDimensions = Value
        End Set
    End Property

    Private mOriginalDimensions As Rectangle

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexRow() As Integer Implements iDraderexBufferControl.draderexRow
        Get
            draderexRow = mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    Private mRow As Integer

    Public Property draderexAutoEnterField() As Boolean Implements iDraderexBufferControl.draderexAutoEnterField
        Get
            draderexAutoEnterField = mblnAutoEnterField
        End Get
        Set(ByVal Value As Boolean)
            mblnAutoEnterField = Value
        End Set
    End Property

    Private mblnAutoEnterField As Boolean
    Public Property draderexEnhancement() As String Implements iDraderexBufferControl.draderexEnhancement
        Get
            draderexEnhancement = mstrEnhancement
        End Get
        Set(ByVal Value As String)
            mstrEnhancement = Value
        End Set
    End Property

    Private mstrEnhancement As String = "HI"

    Public Property draderexFieldPosition() As Integer Implements iDraderexBufferControl.draderexFieldPosition
        Get
            draderexFieldPosition = mFieldPosition
        End Get
        Set(ByVal Value As Integer)
            mFieldPosition = Value
        End Set
    End Property

    Private mFieldPosition As Integer

    Public Property draderexInBuffer() As Boolean Implements iDraderexBufferControl.draderexInBuffer
        Get
            draderexInBuffer = mblnInBuffer
        End Get
        Set(ByVal Value As Boolean)
            mblnInBuffer = Value
        End Set
    End Property

    Private mblnInBuffer As Boolean = True

    <Browsable(False)> _
    Public Property draderexLength() As Integer Implements iDraderexBufferControl.draderexLength
        Get
            draderexLength = mLength
        End Get
        Set(ByVal Value As Integer)
            mLength = Value
        End Set
    End Property

    Private mLength As Integer

    Public Property draderexReadonly() As Boolean
        Get
            draderexReadonly = mblnReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mblnReadOnly = Value
        End Set
    End Property

    Private mblnReadOnly As Boolean
    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexTextBuffer() As String Implements iDraderexBufferControl.draderexTextBuffer
        Get
            draderexTextBuffer = mstrTextBuffer
        End Get
        Set(ByVal Value As String)
            Try
                'Test for the character at the 1st (mid 2) position 
                'of the text buffer. If it is numeric then it is the new buffer layout.
                'Otherwise it is the old layout.
                If Value.Length = 0 OrElse IsNumeric(Value.Substring(1, 1)) Then
                    mUseNewBufferLayout = True
                Else
                    mUseNewBufferLayout = False
                End If
                mstrTextBuffer = Value
                ' Runs after the text is stored, because FromTextBuffer reads mstrTextBuffer.
                FromTextBuffer()
            Catch ex As Exception
                GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.draderexTextBuffer.", ex)
            End Try
        End Set
    End Property

    Private mstrTextBuffer As String

    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        MyBase.OnLocationChanged(e)
        ' In the designer each move records the current bounds, so the design size is whatever the
        ' control last had there and layout runs at scale 1.
        If Me.DesignMode Then
            mOriginalDimensions.X = Left
            mOriginalDimensions.Y = Top
            mOriginalDimensions.Width = Width
            mOriginalDimensions.Height = Height
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        If Me.DesignMode Then
            mOriginalDimensions.X = Left
            mOriginalDimensions.Y = Top
            mOriginalDimensions.Width = Width
            mOriginalDimensions.Height = Height
        End If

        ' At run time every resize lays the children out again relative to the recorded design
        ' bounds.
        Try
            mPanel.Size = Me.ClientSize
            LayoutChildren()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.OnResize.", ex)
        End Try
    End Sub

    <Browsable(False), DefaultValue(False)> _
    Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal value As Boolean)
            MyBase.CausesValidation = value
        End Set
    End Property

    ''' <summary>
    ''' Always passes: the control holds no user-entered value to check.
    ''' </summary>
    Public Function draderexValidate() As Boolean Implements iDraderexBufferControl.draderexValidate
        Return True
    End Function

    <Browsable(True), DefaultValue(2)> _
    Public Property draderexControlState() As iDraderexBufferControl.buffCtlState Implements iDraderexBufferControl.draderexControlState
        Get
            draderexControlState = mDraderexControlState
        End Get
        Set(ByVal Value As iDraderexBufferControl.buffCtlState)
            mDraderexControlState = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the Cancel click with UserAction.None after the buffer has been rewritten and
    ''' draderexFieldChanged set.
    ''' </summary>
    Public Event ProcessControl As iDraderexBufferControl.ProcessControlEventHandler Implements iDraderexBufferControl.ProcessControl
    Private mDraderexControlState As iDraderexBufferControl.buffCtlState

    Public Property draderexDataSource() As String
        Get
            draderexDataSource = mDraderexDataSource
        End Get
        Set(ByVal Value As String)
            mDraderexDataSource = Value
        End Set
    End Property

    Private mDraderexDataSource As String

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property garreFenString() As String Implements iDraderexBufferControl.garreFenString
        Get
            garreFenString = mErrorString
        End Get
        Set(ByVal Value As String)
            mErrorString = Value
        End Set
    End Property

    Private mErrorString As String

    Public Property draderexFieldType() As draderexFieldTypes Implements iDraderexBufferControl.draderexFieldType
        Get
            draderexFieldType = mFieldType
        End Get
        Set(ByVal Value As draderexFieldTypes)
            mFieldType = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs when the control is first created: it resets the bar to 0..100 at 0 and writes a
    ''' matching buffer.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        Try
            With mProgressBar
                .Minimum = 0
                .Maximum = 100
                .Value = 0
                msngProgressBarHeightScale = CType(.Height / Height, Single)
            End With
            ' Rewrites the buffer so draderexTextBuffer matches the reset range and value.
            ToTextBuffer()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.OnCreateControl.", ex)
        End Try
    End Sub

    Private mFieldType As draderexFieldTypes

#End Region

#Region " mbtnCancel Event Procedures"
    Private Sub mbtnCancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnCancel.MouseEnter
        ' Both mouse handlers set the default cursor, so the pointer over the button stays the
        ' default.
        If mbtnCancel.Enabled Then mbtnCancel.Cursor = Cursors.Default
    End Sub

    Private Sub mbtnCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles mbtnCancel.MouseLeave
        mbtnCancel.Cursor = Cursors.Default
    End Sub

    Private Sub mbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnCancel.Click
        Try
            ' Disabled so repeated clicks do nothing; FromTextBuffer re-enables it when the next
            ' buffer arrives and the button is visible.
            mbtnCancel.Enabled = False
            mblnUserCancelled = True
            With mProgressBar
                .Value = .Minimum
            End With
            ' Written while mblnUserCancelled is True, so ProcessControl handlers see a cancelled
            ' flag of Y and a value equal to Minimum.
            ToTextBuffer()
            draderexFieldChanged = True
            RaiseEvent ProcessControl(Me, iDraderexBufferControl.UserAction.None)
            ' Cleared after the event so a later ToTextBuffer writes N again.
            mblnUserCancelled = False
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in draderexProgressBar.mbtnCancel_Click.", ex)
        End Try
    End Sub
#End Region

    Private mOriginalReadOnlyState As Boolean

#Region " Bound Control Requirements"
    ''' <summary>
    ''' Defaults to the old layout's length of 31.
    ''' </summary>
    Private mMaxLength As Integer = RequiredTextBufferLength
    <Browsable(False)> _
    Public Property draderexMaxLength() As Integer Implements iDraderexBufferControl.draderexMaxLength
        Get
            draderexMaxLength = mMaxLength
        End Get
        Set(ByVal Value As Integer)
            mMaxLength = Value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexOriginalEnhancement() As String Implements iDraderexBufferControl.draderexOriginalEnhancement
        Get
            draderexOriginalEnhancement = mOriginalEnhancment
        End Get
        Set(ByVal Value As String)
            mOriginalEnhancment = Value
        End Set
    End Property

    Private mOriginalEnhancment As String
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property draderexOriginalReadOnlyState() As Boolean Implements iDraderexBufferControl.draderexOriginalReadOnlyState
        Get
            draderexOriginalReadOnlyState = mOriginalReadOnlyState
        End Get
        Set(ByVal Value As Boolean)
            mOriginalReadOnlyState = Value
        End Set
    End Property
    <Browsable(True), DefaultValue(True), Description("The control is displayed.")> _
    Public Property draderexVisible() As Boolean
        Get
            draderexVisible = Visible
        End Get
        Set(ByVal Value As Boolean)
            Visible = Value
        End Set
    End Property

#End Region

#Region " Control Requirements"

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        ' In the designer the buffer is rewritten so its visible flag follows the control.
        If Me.DesignMode Then ToTextBuffer()
    End Sub

    ''' <summary>
    ''' Hidden from the property grid; draderexVisible is the version exposed in the designer.
    ''' </summary>
    <DefaultValue(True), Browsable(False)> _
    Public Shadows Property Visible() As Boolean
        Get
            Visible = MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Replaces a Margin of 3 on all sides with 1, only when DesignMode reports True at this
        ' point.
        If DesignMode Then
            If Margin.All = 3 Then
                Margin = New Padding(1)
            End If
        End If
        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

End Class

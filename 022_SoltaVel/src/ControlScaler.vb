' Records each control's original location, client size and font size under a root control, then
' rescales the whole tree in proportion to how each parent's client size has changed.
' InitializeOriginalControlConfiguration walks the tree once and stores one
' OriginalControlConfiguration per control in a Hashtable keyed by the control. Scale must come
' after it; it walks the tree again and scales each child from its parent's record. Buttons and
' DRADEREXChoiceRadioButton controls are also listed in their parent's record. Once a parent's
' children are scaled, all those buttons are set to one shared font size.
Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections
Imports Draderex

Public Class ControlScaler
    ''' <summary>
    ''' Snapshot of one control's layout at initialization, plus the button records of its direct
    ''' children. Every Scale call multiplies from these stored values rather than the live ones, so
    ''' repeated scaling does not compound.
    ''' </summary>
    Public Class OriginalControlConfiguration

        Private mControl As Control
        Private mControlScaler As ControlScaler

        Private mptLocation As Point
        Private mClientSize As Size
        Private msngFontSize As Single

        ''' <summary>
        ''' Records of the Buttons and radio buttons directly under this control, grown one slot at
        ''' a time by their constructors.
        ''' </summary>
        Private moccChildButtons() As OriginalControlConfiguration

        Public Sub New(ByVal c As Control, ByVal cs As ControlScaler)
            Try
                Dim parent As Control = c.Parent

                mControl = c
                mControlScaler = cs
                mptLocation = c.Location
                mClientSize = c.ClientSize

                If Not IsNothing(c.Font) Then
                    msngFontSize = c.Font.Size
                Else
                    ' NaN marks a control that had no font when it was recorded.
                    msngFontSize = Single.NaN
                End If

                If TypeOf (c) Is Button Or TypeOf (Me.mControl) Is DRADEREXChoice.DRADEREXChoiceRadioButton Then
                    ' The parent's record must already be in the table. The initializer adds each
                    ' control before recursing into its children, which guarantees that order.
                    With DirectCast(mControlScaler.mhtOriginalControlConfiguration.Item(parent), OriginalControlConfiguration)
                        If Not IsNothing(.moccChildButtons) Then
                            ' ReDim Preserve to the old length adds one slot: an array of 2
                            ' becomes 0..2, and this record goes into index 2.
                            ReDim Preserve .moccChildButtons(.moccChildButtons.Length)
                        Else
                            ReDim .moccChildButtons(0)
                        End If

                        .moccChildButtons(.moccChildButtons.Length - 1) = Me
                    End With
                End If

            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:ControlScaler:New", ex)
            End Try
        End Sub

        Public Property Location() As Point
            Get
                Return mptLocation
            End Get
            Set(ByVal Value As Point)
                mptLocation = Value
            End Set
        End Property

        Public Property ClientSize() As Size
            Get
                Return mClientSize
            End Get
            Set(ByVal Value As Size)
                mClientSize = Value
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return msngFontSize
            End Get
            Set(ByVal Value As Single)
                msngFontSize = Value
            End Set
        End Property

        Public Sub Scale()
            Try
                Dim parent As Control = mControl.Parent
                Dim paccParentOriginalConfiguration As OriginalControlConfiguration = DirectCast(mControlScaler.mhtOriginalControlConfiguration.Item(parent), OriginalControlConfiguration)
                With paccParentOriginalConfiguration
                    ' A zero original size is written back as 1 in the parent's stored record to
                    ' avoid dividing by zero. From then on that parent is treated as 1 pixel wide
                    ' or high.
                    If .mClientSize.Width = 0 Then
                        .mClientSize.Width = 1
                    End If

                    If .mClientSize.Height = 0 Then
                        .mClientSize.Height = 1
                    End If

                    ' The ratio compares the parent's current client size with its recorded one. A
                    ' parent recorded 400 wide and now 600 gives 1.5, so a child recorded at X 100
                    ' and 80 wide moves to X 150 and becomes 120 wide.
                    Dim WidthRatio As Double = CSng(parent.ClientSize.Width) / CSng(.mClientSize.Width)
                    Dim HeightRatio As Double = CSng(parent.ClientSize.Height) / CSng(.mClientSize.Height)
                    Dim ptNewLocation As Point
                    Dim sizeNewClientSize As Size
                    Dim fsngNewFont As Single

                    ptNewLocation.X = CInt(Me.mptLocation.X * WidthRatio)
                    ptNewLocation.Y = CInt(Me.mptLocation.Y * HeightRatio)

                    sizeNewClientSize.Width = CInt(Me.mClientSize.Width * WidthRatio)
                    sizeNewClientSize.Height = CInt(Me.mClientSize.Height * HeightRatio)

                    ' This runs before the font step, so the font is fitted to the control's
                    ' width from after this resize.
                    Try
                        With Me.mControl
                            ' Fill-docked controls are sized by their parent's layout, so setting
                            ' their location and size is skipped.
                            If Not (.Dock = DockStyle.Fill) Then
                                .SuspendLayout()
                                .Location = ptNewLocation
                                .Size = sizeNewClientSize
                                .ResumeLayout()
                            End If
                        End With
                    Catch ex As Exception
                        ' Wrapping keeps the original exception as InnerException while naming the
                        ' step that failed.
                        Throw New Exception("An exception occurred setting control location/size.", ex)
                    End Try

                    Try
                        With Me.mControl
                            If msngFontSize <> Single.NaN Then
                                ' Font size follows the height ratio only, and CInt rounds it to a
                                ' whole number with banker's rounding: 10 points at a ratio of
                                ' 1.25 gives 12.5, which becomes 12.
                                fsngNewFont = CInt(Me.msngFontSize * HeightRatio)
                                ScaleFont(fsngNewFont)
                            End If

                        End With
                    Catch ex As Exception
                        Throw New Exception("An exception occurred getting the font size to scale.", ex)
                    End Try

                End With
            Catch ex As Exception
                If Me.mControl IsNot Nothing Then
                    Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel.ControlScaler.OriginalControlConfiguration.Scale for control '" + mControl.Name + ", type '" + mControl.GetType.ToString + "', parent '" + mControl.Parent.Name + "'", ex)

                Else
                    Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel.ControlScaler.OriginalControlConfiguration.Scale", ex)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Clamps a Single to the Integer range before converting, so 3e9 gives Integer.MaxValue
        ''' instead of the OverflowException CInt would throw.
        ''' </summary>
        Private Sub ConvertSingleToIntegerWithOverflowCheck(ByVal sngvalue As Single, ByRef intResult As Integer)

            If sngvalue > 2147483647.0F Then
                intResult = Integer.MaxValue
            ElseIf sngvalue < -2147483648.0F Then
                intResult = Integer.MinValue
            Else
                intResult = CInt(sngvalue)
            End If
        End Sub

        Public Sub SetMaximumEqualChildButtonFontHeights()
            Try
                ' NaN means no size has been taken yet. Single.Equals treats NaN as equal to NaN,
                ' so the first record in the list sets the starting value.
                Dim sngMaxFontSize As Single = Single.NaN

                If Not IsNothing(moccChildButtons) Then
                    For Each occ As OriginalControlConfiguration In moccChildButtons
                        If sngMaxFontSize.Equals(Single.NaN) Then
                            sngMaxFontSize = occ.mControl.Font.Size
                        ElseIf Not IsNothing(occ.mControl.Font) Then
                            ' Keeps the smaller size, so after the loop every listed button shares
                            ' the smallest font found among them.
                            If sngMaxFontSize > occ.mControl.Font.Size Then
                                sngMaxFontSize = occ.mControl.Font.Size
                            End If
                        End If
                    Next occ

                    For Each occ As OriginalControlConfiguration In moccChildButtons
                        With occ.mControl
                            ' Each button gets a new Font in its own family and style; only the
                            ' size is made common.
                            occ.mControl.Font = New System.Drawing.Font(.Font.FontFamily, sngMaxFontSize, .Font.Style)
                        End With
                    Next occ
                End If

            Catch ex As Exception
                Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:ControlScaler:SetMaximumEqualChildButtonFontHeights", ex)
            End Try
        End Sub

        Private Sub ScaleFont(ByVal sngScaledFontSize As Single)
            Dim g As Graphics = Nothing
            Try
                Dim szfSizeF As SizeF
                Dim blnFitsHorizontally As Boolean
                Dim fntPrevious As System.Drawing.Font = Nothing
        With Me.mControl
            blnFitsHorizontally = False
            g = Me.mControl.CreateGraphics
            ' Starting at the scaled size, the font steps down by half a point until the measured
            ' text is narrower than the client width or the size reaches zero. Text that never
            ' fits ends at 0.5 points.
            Do While ((Not blnFitsHorizontally) And (sngScaledFontSize > 0.0))
                Dim fntNew As New System.Drawing.Font(.Font.FontFamily, sngScaledFontSize, .Font.Style)
                .Font = fntNew
                ' Only fonts created inside this loop are disposed; the font the control had
                ' before the loop is left alone.
                If Not IsNothing(fntPrevious) Then fntPrevious.Dispose()
                fntPrevious = fntNew
                szfSizeF = g.MeasureString(.Text, .Font)

                If TypeOf (Me.mControl) Is DRADEREXChoice.DRADEREXChoiceRadioButton Then
                    ' Radio buttons hold back 16 pixels of client width beyond the measured text.
                    If szfSizeF.Width < .ClientSize.Width - 16 Then
                        blnFitsHorizontally = True
                    Else
                        sngScaledFontSize = sngScaledFontSize - 0.5
                    End If
                Else
                    If szfSizeF.Width < .ClientSize.Width Then
                        blnFitsHorizontally = True
                    Else
                        sngScaledFontSize = sngScaledFontSize - 0.5
                    End If
                End If

            Loop
            ' Finally still runs on this exit, so the Graphics object is disposed.
            Exit Sub

        End With
    Catch ex As Exception
        Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:ControlScaler:ScaleFont", ex)
    Finally
        If Not IsNothing(g) Then g.Dispose()

    End Try
        End Sub

    End Class

    Public Sub New(ByVal ctlParent As Control)
        mctlRootParent = ctlParent
    End Sub

    Private mctlRootParent As Control
    Private mblnInitialized As Boolean = False
    Private mhtOriginalControlConfiguration As New Hashtable

    Public Sub InitializeOriginalControlConfiguration()
        ' Initialization runs once. Call ClearOriginalControlConfiguration first to capture a new
        ' baseline.
        If mblnInitialized Then Exit Sub

        Dim c As Control
        Dim o As OriginalControlConfiguration

        c = mctlRootParent
        ' The root is recorded first so its children can find it as their parent. Scale never
        ' changes the root's own size; it only serves as the reference for its children.
        o = New OriginalControlConfiguration(c, Me)
        mhtOriginalControlConfiguration.Add(c, o)
        InitializeOriginalControlConfiguration(c)
        mblnInitialized = True
    End Sub

    Public Sub ClearOriginalControlConfiguration()
        mhtOriginalControlConfiguration.Clear()
        mblnInitialized = False
    End Sub

    Public Sub Scale()
        If Not mblnInitialized Then
            Exit Sub
        End If

        ' The root's layout is suspended for the whole pass, so intermediate sizes do not trigger
        ' layout of the tree.
        mctlRootParent.SuspendLayout()
        ScaleChildren(mctlRootParent)
        mctlRootParent.ResumeLayout()
    End Sub

#Region " Public Properties "

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return mblnInitialized
        End Get
    End Property

#End Region

#Region " Private Methods "

    Private Sub InitializeOriginalControlConfiguration(ByVal ctlParent As Control)
        Try
            Dim c As Control
            Dim o As OriginalControlConfiguration

            ' Each control is added before its children are visited, so parents are in the table
            ' before the button records that look them up. Hashtable.Add throws on a control
            ' already present; the Catch reports it, and the rest of this loop is skipped.
            For Each c In ctlParent.Controls
                o = New OriginalControlConfiguration(c, Me)
                mhtOriginalControlConfiguration.Add(c, o)
                InitializeOriginalControlConfiguration(c)
            Next c

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:ControlScaler:InitializeOriginalControlConfiguration", ex)
        End Try
    End Sub

    Private Sub ScaleChildren(ByVal ctlParent As Control)
        Try
            Dim c As Control
            Dim o As OriginalControlConfiguration

            ' Each child is resized before the recursion, because its own children compute their
            ' ratios from its new ClientSize. A control with no record gives Nothing here and the
            ' call throws; the Catch below reports it and the remaining siblings are skipped.
            For Each c In ctlParent.Controls
                o = DirectCast(mhtOriginalControlConfiguration.Item(c), OriginalControlConfiguration)
                o.Scale()
                ScaleChildren(c)
            Next c

            ' The shared button font is applied only after all children and their subtrees are
            ' scaled, so it overrides the sizes ScaleFont chose for each button.
            Dim occParent As OriginalControlConfiguration = DirectCast(mhtOriginalControlConfiguration.Item(ctlParent), OriginalControlConfiguration)
            occParent.SetMaximumEqualChildButtonFontHeights()

        Catch ex As Exception
            Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:ControlScaler:ScaleChildren", ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns Nothing for a control that was not recorded.
    ''' </summary>
    Public Function GetOriginalControlConfiguration(ByVal c As Control) As OriginalControlConfiguration
        Return DirectCast(mhtOriginalControlConfiguration.Item(c), OriginalControlConfiguration)
    End Function

End Class

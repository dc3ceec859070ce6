' Records the position, size and font size of each control beneath a root control, then rescales
' them in proportion to how far the root has been resized since. InitializeOriginalConfiguration
' walks the control tree recursively and stores one OriginalControlConfiguration per control in a
' hashtable keyed by the control. Each snapshot also keeps the root and the root's bounds at that
' moment. Scale walks the same tree, looks up each control and lets its snapshot apply width and
' height ratios to location, size and font. The snapshot must be taken once, while the layout is
' at its reference size, before any Scale call.
Imports System.Runtime.InteropServices
Public Class ControlScalerPlus
    Private mParentCtl As Control
    ''' <summary>
    ''' Keyed by the control instance; Hashtable.Add throws on a duplicate key, so snapshotting the
    ''' same tree twice raises an error that the catch block reports.
    ''' </summary>
    Private mhtOriginalControlConfiguration As Hashtable


    Public Sub InitializeOriginalConfiguration()

        Try
            InitializeOriginalConfiguration(mParentCtl)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in InitializeOriginalConfiguration.", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Depth-first: each child is stored before its own children, so a descendant at any depth gets
    ''' an entry, while the passed control itself is not stored.
    ''' </summary>
    Public Sub InitializeOriginalConfiguration(ByVal ctl As Control)

        Try
            Dim ctlChildCtl As Control
            Dim objInitConfig As OriginalControlConfiguration

            For Each ctlChildCtl In ctl.Controls
                ' Passes the root rather than ctl, so every snapshot measures resizing against the
                ' root's bounds, not against its immediate container's.
                objInitConfig = New OriginalControlConfiguration(ctlChildCtl, mParentCtl) 'create new object for each control to save original config
                mhtOriginalControlConfiguration.Add(ctlChildCtl, objInitConfig) 'Add new object to HashTable
                InitializeOriginalConfiguration(ctlChildCtl) 'Recursive call for any child controls
            Next
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in InitializeOriginalConfiguration.", ex)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Call after the root has been resized; controls are rescaled from their stored originals, so
    ''' repeated calls do not compound.
    ''' </summary>
    Public Sub Scale()

        Try
            ScaleChildren(mParentCtl)
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Scale.", ex)
        Finally

        End Try

    End Sub


    Private Sub ScaleChildren(ByVal ParentControl As Control)

        Try
            Dim ctlChildCtl As Control
            Dim objOriginalControlConfiguration As OriginalControlConfiguration
            For Each ctlChildCtl In ParentControl.Controls
                objOriginalControlConfiguration = CType(mhtOriginalControlConfiguration(ctlChildCtl), OriginalControlConfiguration)
                ' Controls added after the snapshot have no entry and are skipped together with
                ' all their descendants.
                If objOriginalControlConfiguration IsNot Nothing Then
                    objOriginalControlConfiguration.Scale()
                    ScaleChildren(ctlChildCtl)
                End If
            Next

        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ScaleChildren.", ex)
        Finally

        End Try

    End Sub



    ''' <summary>
    ''' Snapshot of one control's original location, size and font size, together with the root
    ''' control and the root's bounds when the snapshot was taken.
    ''' </summary>
    Public Class OriginalControlConfiguration

        Private mParentControl As Control 'The form being scaled
        Private mParentOrigRect As Rectangle 'Its bounds when this snapshot was taken
        Private mControl As Control
        Private mptLocation As Point
        Private mControlSize As Size
        Private mClientSize As Size
        Private msngFontSize As Single


        Public Sub New(ByVal ctl As Control, ByVal ParentControl As Control)
            mParentControl = ParentControl
            mParentOrigRect = ParentControl.Bounds
            SaveControlConfig(ctl)
        End Sub


        ''' <summary>
        ''' Scale reads this as the unscaled baseline, so assigning it moves where the next Scale
        ''' places the control.
        ''' </summary>
        Public Property Location() As Point
            Get
                Return mptLocation
            End Get
            Set(ByVal Value As Point)
                mptLocation = Value
            End Set
        End Property


        Public Property ControlSize() As Size
            Get
                Return mControlSize
            End Get
            Set(ByVal Value As Size)
                mControlSize = Value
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


        Private Sub SaveControlConfig(ByVal ctl As Control)
            mControl = ctl
            mptLocation = ctl.Location
            mControlSize = ctl.Size
            msngFontSize = ctl.Font.Size
        End Sub

        Public Sub Scale()

            Try
                Dim ParentControl As Control = mControl.Parent
                ' Example: a root snapshotted at 800 wide and now 1000 wide gives 1.25, so a
                ' control at X 40 with width 120 moves to X 50 with width 150; a zero original
                ' width gives an infinite or undefined ratio and the CInt conversions below then
                ' throw.
                Dim sngRatioX As Double = mParentControl.Width / mParentOrigRect.Width 'Ratio of parent change in X
                Dim sngRatioY As Double = mParentControl.Height / mParentOrigRect.Height
                Dim ptLoc As System.Drawing.Point
                Dim intScaledFontSize As Single
                Dim szeSize As System.Drawing.Size

                ptLoc.X = CInt(mptLocation.X * sngRatioX)
                ptLoc.Y = CInt(mptLocation.Y * sngRatioY)
                szeSize.Width = CInt(mControlSize.Width * sngRatioX)
                szeSize.Height = CInt(mControlSize.Height * sngRatioY)
                Try
                    With mControl
                        If msngFontSize <> Single.NaN Then
                            ' The font follows the height ratio only, and CInt rounds to a whole
                            ' point with ties to even: 8.25 at ratio 1.2 gives 9.9, hence 10. This
                            ' is only the starting size; ScaleFont may shrink it.
                            intScaledFontSize = CInt(msngFontSize * sngRatioY)
                            ' The font is fitted after Location and Size change, so the text
                            ' is measured against the control's new width.
                        End If
                    End With
                Catch e As Exception
                    Throw New Exception("An exception occurred getting the font size to scale.", e)
                End Try
                Try
                    With mControl
                        ' Fill-docked controls get their bounds from the docking layout, so only
                        ' their font is scaled; suspending layout applies Location and Size as one
                        ' change.
                        If .Dock <> DockStyle.Fill Then
                            .SuspendLayout()
                            .Location = ptLoc
                            .Size = szeSize
                            .ResumeLayout()
                        End If
                        If msngFontSize <> Single.NaN Then ScaleFont(intScaledFontSize)
                    End With
                Catch e As Exception
                    Throw New Exception("An exception occurred setting control location/size.", e)
                End Try
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in Scale.", ex)
            Finally

            End Try

        End Sub

        ''' <summary>
        ''' Assigns the candidate size, measures the control's text with it and, while the text is
        ''' not strictly narrower than the client area, steps down by 0.5 point. Example: starting
        ''' at 10 with client width 100, text measuring 112 at 10, 104 at 9.5 and 98 at 9 keeps 9.
        ''' If nothing fits, the loop ends when the size reaches zero, leaving the 0.5 point font in
        ''' place.
        ''' </summary>
        Private Sub ScaleFont(ByVal sngScaledFontSize As Single)

            Dim grfx As System.Drawing.Graphics = Nothing
            Try
                With mControl
                    Dim blnFit As Boolean = False
                    Dim fntLoop As Drawing.Font = Nothing
                    grfx = .CreateGraphics()
                    While Not blnFit And sngScaledFontSize > 0
                        Dim fntPrev As Drawing.Font = fntLoop
                        fntLoop = New Drawing.Font(.Font.FontFamily, sngScaledFontSize, .Font.Style)
                        .Font = fntLoop
                        ' Only fonts created by this loop are disposed; the font the control had
                        ' on entry is left alone.
                        If fntPrev IsNot Nothing Then fntPrev.Dispose()
                        Dim sf As SizeF = grfx.MeasureString(.Text, .Font)

                        'an DRADEREXChoiceRadioButton needs to leave space for it's text check box.
                        'Hence, it needs to assume the left DirectLabel's width
                        If TypeOf (mControl) Is DRADEREXChoice.DRADEREXChoiceRadioButton Then
                            If sf.Width < .ClientSize.Width - 16 Then
                                blnFit = True
                            Else
                                sngScaledFontSize -= 0.5F
                            End If
                        Else
                            If sf.Width < .ClientSize.Width Then
                                blnFit = True
                            Else
                                sngScaledFontSize -= 0.5F
                            End If
                        End If
                    End While
                End With
            Catch ex As Exception
                Draderex.Utils.GarreFenDlg.ShowError("An error occurred in SoltaVel:ControlScaler:ScaleFont", ex)
            Finally
                ' The Graphics from CreateGraphics is released even when measuring fails.
                If Not IsNothing(grfx) Then grfx.Dispose()
            End Try

        End Sub

    End Class


End Class

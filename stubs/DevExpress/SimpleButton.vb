' Stand-in for DevExpress.XtraEditors.SimpleButton (outside code): a WinForms Button with the
' border styles, image placement, tool tip, focus rule and normal/hovered appearance the callers set.

Namespace DevExpress.XtraEditors.Controls
    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
        Flat
        HotFlat
        UltraFlat
        Style3D
        Office2003
    End Enum
End Namespace

Namespace DevExpress.XtraEditors

    Public Enum ImageLocation
        [Default]
        TopCenter
        TopLeft
        TopRight
        MiddleCenter
        MiddleLeft
        MiddleRight
        BottomCenter
        BottomLeft
        BottomRight
    End Enum

    Public Class SimpleButton
        Inherits Button

        Private mButtonStyle As Global.DevExpress.XtraEditors.Controls.BorderStyles = Global.DevExpress.XtraEditors.Controls.BorderStyles.Default
        Private mImageLocation As ImageLocation = ImageLocation.Default
        Private mAllowFocus As Boolean = True
        Private mToolTip As String
        Private mToolTipTitle As String
        Private mTip As ToolTip
        Private mHot As Boolean
        Private WithEvents mAppearance As New Utils.AppearanceObject
        Private WithEvents mAppearanceHovered As New Utils.AppearanceObject

        Public ReadOnly Property Appearance As Utils.AppearanceObject
            Get
                Return mAppearance
            End Get
        End Property

        Public ReadOnly Property AppearanceHovered As Utils.AppearanceObject
            Get
                Return mAppearanceHovered
            End Get
        End Property

        ''' <summary>False: a click does not move the focus to the button.</summary>
        Public Property AllowFocus As Boolean
            Get
                Return mAllowFocus
            End Get
            Set(value As Boolean)
                mAllowFocus = value
                SetStyle(ControlStyles.Selectable, value)
            End Set
        End Property

        Public Property ButtonStyle As Global.DevExpress.XtraEditors.Controls.BorderStyles
            Get
                Return mButtonStyle
            End Get
            Set(value As Global.DevExpress.XtraEditors.Controls.BorderStyles)
                mButtonStyle = value
                ApplyStyle()
            End Set
        End Property

        Public Property ImageLocation As ImageLocation
            Get
                Return mImageLocation
            End Get
            Set(value As ImageLocation)
                mImageLocation = value
                Select Case value
                    Case ImageLocation.Default, ImageLocation.MiddleLeft
                        ImageAlign = ContentAlignment.MiddleLeft : TextImageRelation = TextImageRelation.ImageBeforeText
                    Case ImageLocation.MiddleRight
                        ImageAlign = ContentAlignment.MiddleRight : TextImageRelation = TextImageRelation.TextBeforeImage
                    Case ImageLocation.TopCenter, ImageLocation.TopLeft, ImageLocation.TopRight
                        ImageAlign = ContentAlignment.TopCenter : TextImageRelation = TextImageRelation.ImageAboveText
                    Case ImageLocation.BottomCenter, ImageLocation.BottomLeft, ImageLocation.BottomRight
                        ImageAlign = ContentAlignment.BottomCenter : TextImageRelation = TextImageRelation.TextAboveImage
                    Case Else
                        ImageAlign = ContentAlignment.MiddleCenter : TextImageRelation = TextImageRelation.Overlay
                End Select
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return mToolTip
            End Get
            Set(value As String)
                mToolTip = value
                UpdateToolTip()
            End Set
        End Property

        Public Property ToolTipTitle As String
            Get
                Return mToolTipTitle
            End Get
            Set(value As String)
                mToolTipTitle = value
                UpdateToolTip()
            End Set
        End Property

        Public Sub New()
            ImageLocation = ImageLocation.Default
            ApplyStyle()
        End Sub

        ''' <summary>The tip shows the text under its title; a title alone is shown as the tip.</summary>
        Private Sub UpdateToolTip()
            If mTip Is Nothing Then mTip = New ToolTip
            If String.IsNullOrEmpty(mToolTip) Then
                mTip.ToolTipTitle = ""
                mTip.SetToolTip(Me, mToolTipTitle)
            Else
                mTip.ToolTipTitle = If(mToolTipTitle, "")
                mTip.SetToolTip(Me, mToolTip)
            End If
        End Sub

        Private Sub ApplyStyle()
            Select Case mButtonStyle
                Case Global.DevExpress.XtraEditors.Controls.BorderStyles.Default, Global.DevExpress.XtraEditors.Controls.BorderStyles.Style3D
                    FlatStyle = FlatStyle.Standard
                Case Global.DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = 0
                Case Global.DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
                    ' The border shows only while the mouse is over the button.
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = If(mHot, 1, 0)
                Case Else
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = 1
            End Select
            ApplyAppearance()
        End Sub

        Private Sub ApplyAppearance()
            Dim look As Utils.AppearanceObject = If(mHot AndAlso mAppearanceHovered.Options.UseBackColor, mAppearanceHovered, mAppearance)
            If look.Options.UseBackColor Then
                BackColor = look.BackColor
                UseVisualStyleBackColor = False
            ElseIf mAppearance.Options.UseBackColor Then
                BackColor = mAppearance.BackColor
            End If
            If mAppearance.Options.UseForeColor Then ForeColor = mAppearance.ForeColor
            If mAppearance.Options.UseFont AndAlso mAppearance.Font IsNot Nothing Then Font = mAppearance.Font
            If FlatStyle = FlatStyle.Flat AndAlso mAppearanceHovered.Options.UseBackColor Then
                FlatAppearance.MouseOverBackColor = mAppearanceHovered.BackColor
            End If
        End Sub

        Private Sub Appearance_Changed(sender As Object, e As EventArgs) Handles mAppearance.Changed, mAppearanceHovered.Changed
            ApplyAppearance()
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            mHot = True
            ApplyStyle()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            mHot = False
            ApplyStyle()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso mTip IsNot Nothing Then mTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

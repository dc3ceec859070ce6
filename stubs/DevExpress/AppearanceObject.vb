' Stand-in for DevExpress.Utils appearance objects (outside code): the colours and font a control
' paints with and the Use* options that say which of them count. Setting a colour or the font turns
' its option on; any change raises Changed so the owning control can repaint.

Namespace DevExpress.Utils

    Public Class AppearanceOptions
        Private mUseBackColor As Boolean
        Private mUseForeColor As Boolean
        Private mUseFont As Boolean

        Public Event Changed As EventHandler

        Public Property UseBackColor As Boolean
            Get
                Return mUseBackColor
            End Get
            Set(value As Boolean)
                mUseBackColor = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return mUseForeColor
            End Get
            Set(value As Boolean)
                mUseForeColor = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property UseFont As Boolean
            Get
                Return mUseFont
            End Get
            Set(value As Boolean)
                mUseFont = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class AppearanceObject
        Private mBackColor As Color = Color.Empty
        Private mForeColor As Color = Color.Empty
        Private mFont As Font
        Private WithEvents mOptions As New AppearanceOptions

        Public Event Changed As EventHandler

        Public ReadOnly Property Options As AppearanceOptions
            Get
                Return mOptions
            End Get
        End Property

        Public Property BackColor As Color
            Get
                Return mBackColor
            End Get
            Set(value As Color)
                mBackColor = value
                mOptions.UseBackColor = Not value.IsEmpty
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return mForeColor
            End Get
            Set(value As Color)
                mForeColor = value
                mOptions.UseForeColor = Not value.IsEmpty
            End Set
        End Property

        Public Property Font As Font
            Get
                Return mFont
            End Get
            Set(value As Font)
                mFont = value
                mOptions.UseFont = value IsNot Nothing
            End Set
        End Property

        ''' <summary>The font to paint with: this one when used, else the fallback.</summary>
        Public Function GetFont(fallback As Font) As Font
            Return If(mOptions.UseFont AndAlso mFont IsNot Nothing, mFont, fallback)
        End Function

        Public Function GetBackColor(fallback As Color) As Color
            Return If(mOptions.UseBackColor AndAlso Not mBackColor.IsEmpty, mBackColor, fallback)
        End Function

        Public Function GetForeColor(fallback As Color) As Color
            Return If(mOptions.UseForeColor AndAlso Not mForeColor.IsEmpty, mForeColor, fallback)
        End Function

        Private Sub mOptions_Changed(sender As Object, e As EventArgs) Handles mOptions.Changed
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

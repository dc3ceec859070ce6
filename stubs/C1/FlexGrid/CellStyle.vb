' Stand-in for the ComponentOne C1FlexGrid component (C1.Win.C1FlexGrid): cell styles.
' A style defines only the elements set on it; the rest come from the style it is based on
' (Normal for every other named style) and, for Normal, from the grid control itself.
Imports System.Globalization
Imports System.Text

Namespace C1.Win.C1FlexGrid

    Public Class CellBorder
        Private ReadOnly mStyle As CellStyle
        Friend mBorderStyle As BorderStyleEnum = BorderStyleEnum.Flat
        Friend mWidth As Integer = 1
        Friend mColor As Color = SystemColors.ControlDark
        Friend mDirection As BorderDirEnum = BorderDirEnum.Both

        Friend Sub New(ByVal owner As CellStyle)
            mStyle = owner
        End Sub

        ' The border that applies: this one when the style defines it, else the base style's.
        Private Function Effective() As CellBorder
            Dim s As CellStyle = mStyle
            Dim guard As Integer = 0
            While s IsNot Nothing AndAlso (s.mDefined And StyleElementFlags.Border) = 0 AndAlso guard < 32
                s = s.BaseStyle
                guard += 1
            End While
            Return If(s Is Nothing, Me, s.Border)
        End Function

        Public Property Style() As BorderStyleEnum
            Get
                Return Effective().mBorderStyle
            End Get
            Set(ByVal value As BorderStyleEnum)
                Adopt() : mBorderStyle = value : mStyle.Changed()
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return Effective().mWidth
            End Get
            Set(ByVal value As Integer)
                Adopt() : mWidth = value : mStyle.Changed()
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return Effective().mColor
            End Get
            Set(ByVal value As Color)
                Adopt() : mColor = value : mStyle.Changed()
            End Set
        End Property

        Public Property Direction() As BorderDirEnum
            Get
                Return Effective().mDirection
            End Get
            Set(ByVal value As BorderDirEnum)
                Adopt() : mDirection = value : mStyle.Changed()
            End Set
        End Property

        ' Setting one part of an inherited border first copies the inherited parts.
        Private Sub Adopt()
            If (mStyle.mDefined And StyleElementFlags.Border) = 0 Then
                CopyFrom(Effective())
                mStyle.mDefined = mStyle.mDefined Or StyleElementFlags.Border
            End If
        End Sub

        Friend Sub CopyFrom(ByVal b As CellBorder)
            If b Is Me Then Exit Sub
            mBorderStyle = b.mBorderStyle : mWidth = b.mWidth : mColor = b.mColor : mDirection = b.mDirection
        End Sub
    End Class

    Public Class CellStyle
        Friend mOwner As CellStyleCollection
        Friend mName As String
        Friend mBaseName As String
        Friend mDefined As StyleElementFlags
        Private mBackColor As Color
        Private mForeColor As Color
        Private mFont As Font
        Private mTextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Private mWordWrap As Boolean
        Private mTrimming As StringTrimming = StringTrimming.None
        Private ReadOnly mBorder As CellBorder

        Friend Sub New(ByVal owner As CellStyleCollection, ByVal name As String, ByVal baseName As String)
            mOwner = owner
            mName = name
            mBaseName = baseName
            mBorder = New CellBorder(Me)
        End Sub

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        ''' <summary>The style whose elements are used where this one defines none.</summary>
        Friend ReadOnly Property BaseStyle() As CellStyle
            Get
                If mOwner Is Nothing OrElse mBaseName Is Nothing Then Return Nothing
                If String.Equals(mBaseName, mName, StringComparison.OrdinalIgnoreCase) Then Return Nothing
                Return mOwner.Find(mBaseName)
            End Get
        End Property

        ''' <summary>The elements this style sets itself.</summary>
        Public ReadOnly Property DefinedElements() As StyleElementFlags
            Get
                Return mDefined
            End Get
        End Property

        Friend Sub Changed()
            If mOwner IsNot Nothing Then mOwner.StyleChanged()
        End Sub

        ' The style (this or one it is based on) that defines the element, or Nothing.
        Private Function Src(ByVal flag As StyleElementFlags) As CellStyle
            Dim s As CellStyle = Me
            Dim guard As Integer = 0
            While s IsNot Nothing AndAlso (s.mDefined And flag) = 0 AndAlso guard < 32
                s = s.BaseStyle
                guard += 1
            End While
            Return s
        End Function

        Private Function Grid() As C1FlexGrid
            Return If(mOwner Is Nothing, Nothing, mOwner.mGrid)
        End Function

        Public Property BackColor() As Color
            Get
                Dim s As CellStyle = Src(StyleElementFlags.BackColor)
                If s IsNot Nothing Then Return s.mBackColor
                Return If(Grid() Is Nothing, SystemColors.Window, Grid().BackColor)
            End Get
            Set(ByVal value As Color)
                mBackColor = value
                mDefined = mDefined Or StyleElementFlags.BackColor
                Changed()
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Dim s As CellStyle = Src(StyleElementFlags.ForeColor)
                If s IsNot Nothing Then Return s.mForeColor
                Return If(Grid() Is Nothing, SystemColors.WindowText, Grid().ForeColor)
            End Get
            Set(ByVal value As Color)
                mForeColor = value
                mDefined = mDefined Or StyleElementFlags.ForeColor
                Changed()
            End Set
        End Property

        Public Property Font() As Font
            Get
                Dim s As CellStyle = Src(StyleElementFlags.Font)
                If s IsNot Nothing Then Return s.mFont
                Return If(Grid() Is Nothing, Control.DefaultFont, Grid().Font)
            End Get
            Set(ByVal value As Font)
                mFont = value
                If value Is Nothing Then
                    mDefined = mDefined And Not StyleElementFlags.Font
                Else
                    mDefined = mDefined Or StyleElementFlags.Font
                End If
                Changed()
            End Set
        End Property

        Friend Property TextAlign() As TextAlignEnum
            Get
                Dim s As CellStyle = Src(StyleElementFlags.TextAlign)
                Return If(s Is Nothing, TextAlignEnum.GeneralCenter, s.mTextAlign)
            End Get
            Set(ByVal value As TextAlignEnum)
                mTextAlign = value
                mDefined = mDefined Or StyleElementFlags.TextAlign
                Changed()
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Dim s As CellStyle = Src(StyleElementFlags.WordWrap)
                Return s IsNot Nothing AndAlso s.mWordWrap
            End Get
            Set(ByVal value As Boolean)
                mWordWrap = value
                mDefined = mDefined Or StyleElementFlags.WordWrap
                Changed()
            End Set
        End Property

        Public Property Trimming() As StringTrimming
            Get
                Dim s As CellStyle = Src(StyleElementFlags.Trimming)
                Return If(s Is Nothing, StringTrimming.None, s.mTrimming)
            End Get
            Set(ByVal value As StringTrimming)
                mTrimming = value
                mDefined = mDefined Or StyleElementFlags.Trimming
                Changed()
            End Set
        End Property

        Public ReadOnly Property Border() As CellBorder
            Get
                Return mBorder
            End Get
        End Property

        ''' <summary>Copies the elements defined on another style into this one.</summary>
        Friend Sub MergeWith(ByVal other As CellStyle)
            If other Is Nothing OrElse other Is Me Then Exit Sub
            Dim d As StyleElementFlags = other.mDefined
            If (d And StyleElementFlags.BackColor) <> 0 Then mBackColor = other.mBackColor
            If (d And StyleElementFlags.ForeColor) <> 0 Then mForeColor = other.mForeColor
            If (d And StyleElementFlags.Font) <> 0 Then mFont = other.mFont
            If (d And StyleElementFlags.TextAlign) <> 0 Then mTextAlign = other.mTextAlign
            If (d And StyleElementFlags.WordWrap) <> 0 Then mWordWrap = other.mWordWrap
            If (d And StyleElementFlags.Trimming) <> 0 Then mTrimming = other.mTrimming
            If (d And StyleElementFlags.Border) <> 0 Then mBorder.CopyFrom(other.Border)
            mDefined = mDefined Or d
            Changed()
        End Sub

        ''' <summary>A free-standing style with every element resolved (what a cell shows).</summary>
        Friend Function Resolved() As CellStyle
            Dim r As New CellStyle(Nothing, mName, Nothing)
            r.mBackColor = BackColor
            r.mForeColor = ForeColor
            r.mFont = Font
            r.mTextAlign = TextAlign
            r.mWordWrap = WordWrap
            r.mTrimming = Trimming
            r.mBorder.mBorderStyle = mBorder.Style
            r.mBorder.mWidth = mBorder.Width
            r.mBorder.mColor = mBorder.Color
            r.mBorder.mDirection = mBorder.Direction
            r.mDefined = StyleElementFlags.All
            Return r
        End Function

        ''' <summary>The text form "Key:Value;" of the defined elements (the StyleInfo format).</summary>
        Friend Function BuildString() As String
            Dim sb As New StringBuilder
            Dim cc As New ColorConverter
            If (mDefined And StyleElementFlags.Font) <> 0 AndAlso mFont IsNot Nothing Then sb.Append("Font:" & New FontConverter().ConvertToInvariantString(mFont) & ";")
            If (mDefined And StyleElementFlags.BackColor) <> 0 Then sb.Append("BackColor:" & cc.ConvertToInvariantString(mBackColor) & ";")
            If (mDefined And StyleElementFlags.ForeColor) <> 0 Then sb.Append("ForeColor:" & cc.ConvertToInvariantString(mForeColor) & ";")
            If (mDefined And StyleElementFlags.TextAlign) <> 0 Then sb.Append("TextAlign:" & mTextAlign.ToString() & ";")
            If (mDefined And StyleElementFlags.WordWrap) <> 0 Then sb.Append("WordWrap:" & mWordWrap.ToString() & ";")
            If (mDefined And StyleElementFlags.Trimming) <> 0 Then sb.Append("Trimming:" & mTrimming.ToString() & ";")
            If (mDefined And StyleElementFlags.Border) <> 0 Then
                sb.Append("Border:" & mBorder.mBorderStyle.ToString() & "," & mBorder.mWidth.ToString(CultureInfo.InvariantCulture) & "," &
                          cc.ConvertToInvariantString(mBorder.mColor) & "," & mBorder.mDirection.ToString() & ";")
            End If
            Return sb.ToString()
        End Function

        ''' <summary>Reads "Key:Value;" pairs as written by BuildString (and by the form designer).
        ''' Keys it does not know are skipped.</summary>
        Friend Sub ParseString(ByVal text As String)
            If String.IsNullOrEmpty(text) Then Exit Sub
            For Each part As String In text.Split(";"c)
                Dim i As Integer = part.IndexOf(":"c)
                If i <= 0 Then Continue For
                Dim key As String = part.Substring(0, i).Trim()
                Dim value As String = part.Substring(i + 1).Trim()
                Select Case key.ToLowerInvariant()
                    Case "backcolor" : BackColor = ParseColor(value)
                    Case "forecolor" : ForeColor = ParseColor(value)
                    Case "font" : Font = CType(New FontConverter().ConvertFromInvariantString(value), Font)
                    Case "textalign" : TextAlign = CType([Enum].Parse(GetType(TextAlignEnum), value, True), TextAlignEnum)
                    Case "wordwrap" : WordWrap = Boolean.Parse(value)
                    Case "trimming" : Trimming = CType([Enum].Parse(GetType(StringTrimming), value, True), StringTrimming)
                    Case "border"
                        ' style,width,color,direction (the colour may itself hold commas: "r, g, b").
                        Dim p() As String = value.Split(","c)
                        If p.Length > 0 Then Border.Style = CType([Enum].Parse(GetType(BorderStyleEnum), p(0).Trim(), True), BorderStyleEnum)
                        If p.Length > 1 Then Border.Width = Integer.Parse(p(1).Trim(), CultureInfo.InvariantCulture)
                        If p.Length > 3 Then
                            Border.Color = ParseColor(String.Join(",", p, 2, p.Length - 3))
                            Border.Direction = CType([Enum].Parse(GetType(BorderDirEnum), p(p.Length - 1).Trim(), True), BorderDirEnum)
                        ElseIf p.Length = 3 Then
                            Border.Color = ParseColor(p(2))
                        End If
                End Select
            Next
        End Sub

        Private Shared Function ParseColor(ByVal value As String) As Color
            Return CType(New ColorConverter().ConvertFromInvariantString(value.Trim()), Color)
        End Function

        Public Overrides Function ToString() As String
            Return mName
        End Function
    End Class

    ''' <summary>The grid's named styles: the built-in ones plus those the code adds.</summary>
    Public Class CellStyleCollection
        Implements IEnumerable

        Friend mGrid As C1FlexGrid
        Private ReadOnly mList As New List(Of CellStyle)
        Private Shared ReadOnly BuiltInNames() As String = {"Normal", "Alternate", "Fixed", "Highlight", "Focus", "Frozen", "EmptyArea"}

        Friend Sub New()
            AddBuiltIns()
        End Sub

        ''' <summary>Builds the collection from its text form: "Name{Key:Value;...}" items separated by
        ''' tabs (keys BackColor, ForeColor, Font, TextAlign, WordWrap, Trimming and
        ''' Border:style,width,colour,direction).</summary>
        Public Sub New(ByVal styleInfo As String)
            AddBuiltIns()
            ParseString(styleInfo)
        End Sub

        Private Sub AddBuiltIns()
            mList.Clear()
            For Each n As String In BuiltInNames
                mList.Add(New CellStyle(Me, n, If(n = "Normal", Nothing, "Normal")))
            Next
            Fixed.BackColor = SystemColors.Control
            Fixed.ForeColor = SystemColors.ControlText
            Fixed.Border.Color = SystemColors.ControlDark
            Normal.Border.Color = SystemColors.Control
            Highlight.BackColor = SystemColors.Highlight
            Highlight.ForeColor = SystemColors.HighlightText
            EmptyArea.BackColor = SystemColors.AppWorkspace
            EmptyArea.Border.Color = SystemColors.ControlDarkDark
        End Sub

        Friend Function Find(ByVal name As String) As CellStyle
            For Each s As CellStyle In mList
                If String.Equals(s.mName, name, StringComparison.OrdinalIgnoreCase) Then Return s
            Next
            Return Nothing
        End Function

        Friend Sub StyleChanged()
            If mGrid IsNot Nothing Then mGrid.Invalidate()
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Return Find(name)
            End Get
        End Property

        Public ReadOnly Property Normal() As CellStyle
            Get
                Return Find("Normal")
            End Get
        End Property
        ''' <summary>Used for every other data row when it defines anything.</summary>
        Public ReadOnly Property Alternate() As CellStyle
            Get
                Return Find("Alternate")
            End Get
        End Property
        Public ReadOnly Property Fixed() As CellStyle
            Get
                Return Find("Fixed")
            End Get
        End Property
        ''' <summary>Laid over selected cells.</summary>
        Public ReadOnly Property Highlight() As CellStyle
            Get
                Return Find("Highlight")
            End Get
        End Property
        ''' <summary>Laid over the cursor cell.</summary>
        Public ReadOnly Property Focus() As CellStyle
            Get
                Return Find("Focus")
            End Get
        End Property
        ''' <summary>Fills the part of the control below and right of the cells.</summary>
        Public ReadOnly Property EmptyArea() As CellStyle
            Get
                Return Find("EmptyArea")
            End Get
        End Property

        ''' <summary>Adds a style based on Normal; an existing style of that name is returned as is.</summary>
        Public Function Add(ByVal name As String) As CellStyle
            Return Add(name, Nothing)
        End Function

        ''' <summary>Adds a style (or takes the existing one of that name) and copies into it what
        ''' basedOn defines or inherits short of Normal.</summary>
        Public Function Add(ByVal name As String, ByVal basedOn As CellStyle) As CellStyle
            Dim s As CellStyle = Find(name)
            If s Is Nothing Then
                s = New CellStyle(Me, name, "Normal")
                mList.Add(s)
            End If
            If basedOn IsNot Nothing Then
                Dim chain As New List(Of CellStyle)
                Dim x As CellStyle = basedOn
                While x IsNot Nothing AndAlso chain.Count < 32 AndAlso (x Is basedOn OrElse x.mName <> "Normal")
                    chain.Insert(0, x)
                    x = x.BaseStyle
                End While
                For Each c As CellStyle In chain
                    s.MergeWith(c)
                Next
            End If
            Return s
        End Function

        Public Function Contains(ByVal name As String) As Boolean
            Return Find(name) IsNot Nothing
        End Function

        ''' <summary>Drops every added style and returns the built-in ones to their defaults.</summary>
        Public Sub Clear()
            For Each s As CellStyle In mList
                s.mOwner = Nothing
            Next
            AddBuiltIns()
            StyleChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToArray().GetEnumerator()
        End Function

        ''' <summary>The text form of the styles that define anything.</summary>
        Friend Function BuildString() As String
            Dim sb As New StringBuilder
            For Each s As CellStyle In mList
                Dim body As String = s.BuildString()
                If body.Length > 0 Then sb.Append(s.mName & "{" & body & "}" & vbTab)
            Next
            Return sb.ToString()
        End Function

        Friend Sub ParseString(ByVal text As String)
            If String.IsNullOrEmpty(text) Then Exit Sub
            For Each item As String In text.Split(New Char() {ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim open As Integer = item.IndexOf("{"c)
                Dim close As Integer = item.LastIndexOf("}"c)
                If open <= 0 OrElse close < open Then Continue For
                Dim s As CellStyle = Add(item.Substring(0, open).Trim())
                s.ParseString(item.Substring(open + 1, close - open - 1))
            Next
        End Sub
    End Class

End Namespace

' Builds the application's font tables at startup and answers lookups against them. BuildFonts
' steps point sizes from 40.75 down to 1.5 twice. The first pass, in the legacy family, fills
' FontInfoList with one FontInfo per distinct rendered height. The second pass, in the non-legacy
' family, fills GridFontList with sizes whose height falls inside a band set by fractions of the
' screen size. Both lists run from the tallest font to the shortest, and the lookup functions rely
' on that order to stop scanning early. StdGridFontIndex and MinAutoFontIndex point into
' GridFontList and are first set by BuildFonts, so BuildFonts must run once before they or the
' lookups are used.
Option Explicit On 
Imports System.Windows.Forms
Imports System.Drawing
Imports O = DevExpress.XtraEditors

Public Class Common
    ''' <summary>
    ''' Installed family names are matched against this as a prefix, and every legacy font
    ''' BuildFonts creates must report exactly this name or the build fails.
    ''' </summary>
    Public Const DraderexLegacyFontName As String = "DRADEREX01"
    ''' <summary>
    ''' Family used for every non-legacy, larger, message-label, function-key and grid font.
    ''' </summary>
    Public Const DraderexNonLegacyFontName As String = "Arial"

    ''' <summary>
    ''' Passed as the GDI character set argument to the Font constructors.
    ''' </summary>
    Public Const ZeroByte As Byte = 0

    ' ************************************************************************************************
    '                   The DRADEREX Font must be installed on the control machine
    '               and the check for installation is required. This is not tested
    '                   if all of these required tests are not met an out put 
    '                       that some needed is not present dialog is displayed.
    ' *************************************************************************************************
    Public Class FontInfo
        ''' <summary>
        ''' Position of this entry in FontInfoList, assigned in build order, so 0 is the tallest
        ''' legacy font.
        ''' </summary>
        Private mIndex As Integer
        ''' <summary>
        ''' The legacy font that every other font here takes its point size from; the other Font
        ''' fields start as Nothing and are created and cached on the first read of their property.
        ''' </summary>
        Private mRegFontL As Font
        Private mBoldFontL As Font
        Private mUnderlineFontL As Font
        Private mRegFontNL As Font
        Private mBoldFontNL As Font
        Private mUnderlineFontNL As Font
        Private mItalicFontNL As Font
        Private mBoldUnderlineFontNL As Font
        Private mRegFontNlLrgr As Font
        Private mBoldFontNlLrgr As Font
        Private mUnderlineFontNlLrgr As Font
        Private mItalicFontNlLrgr As Font
        Private mBoldUnderlineFontNlLrgr As Font
        Private mMsgLabelFont As Font
        Private mFunkKeysFont As Font
        Private mFunkKeysBoldFont As Font
        Private mFunkKeysFontLrgr As Font
        Private mFunkKeysBoldFontLrgr As Font

        ''' <summary>
        ''' Width is the average per-character width over a 40-character run of M, and Height is the
        ''' measured height of that run.
        ''' </summary>
        Private mCharSizeL As SizeF

        ''' <summary>
        ''' Panel size in pixels, scaled from a 660 by 466 base by the two change factors.
        ''' </summary>
        Private mPanelWidth As Integer
        Private mPanelHeight As Integer
        ''' <summary>
        ''' Ratios of the character cell to an 8 by 16 base; e.g. a 10 by 20 cell gives 1.25 for
        ''' each.
        ''' </summary>
        Private mChangeFactorW As Double
        Private mChangeFactorH As Double

        ''' <summary>
        ''' Stores the measured values only; no derived font exists until its property is first
        ''' read.
        ''' </summary>
        Public Sub New(ByVal _Index As Integer, _
                       ByVal _RegFont As Font, _
                       ByVal _CharSizeL As SizeF, _
                       ByVal _PanelWidth As Integer, _
                       ByVal _PanelHeight As Integer, _
                       ByVal _ChangeFactorW As Double, _
                       ByVal _ChangeFactorH As Double)
            mIndex = _Index
            mRegFontL = _RegFont
            mCharSizeL = _CharSizeL
            mPanelHeight = _PanelHeight
            mPanelWidth = _PanelWidth
            mChangeFactorW = _ChangeFactorW
            mChangeFactorH = _ChangeFactorH
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return mIndex
            End Get
        End Property

        Public ReadOnly Property RegFontL() As Font
            Get
                Return mRegFontL
            End Get
        End Property
        ''' <summary>
        ''' The bold style replaces RegFontL's style, and the result is cached so later reads return
        ''' the same instance.
        ''' </summary>
        Public ReadOnly Property BoldFontL() As Font
            Get
                If mBoldFontL Is Nothing Then mBoldFontL = New Font(RegFontL, FontStyle.Bold)
                Return mBoldFontL
            End Get
        End Property
        Public ReadOnly Property UnderlineFontL() As Font
            Get
                If mUnderlineFontL Is Nothing Then mUnderlineFontL = New Font(RegFontL, FontStyle.Underline)
                Return mUnderlineFontL
            End Get
        End Property
        '-----
        Public ReadOnly Property RegFontNL() As Font
            Get
                ' Same point size as the legacy font but in the non-legacy family, so the two can
                ' render at different pixel heights.
                If mRegFontNL Is Nothing Then mRegFontNL = New Font(DraderexNonLegacyFontName, RegFontL.Size, FontStyle.Regular, GraphicsUnit.Point, ZeroByte)
                Return mRegFontNL
            End Get
        End Property
        Public ReadOnly Property BoldFontNL() As Font
            Get
                If mBoldFontNL Is Nothing Then mBoldFontNL = New Font(RegFontNL, FontStyle.Bold)
                Return mBoldFontNL
            End Get
        End Property
        Public ReadOnly Property UnderlineFontNL() As Font
            Get
                If mUnderlineFontNL Is Nothing Then mUnderlineFontNL = New Font(RegFontNL, FontStyle.Underline)
                Return mUnderlineFontNL
            End Get
        End Property
        Public ReadOnly Property ItalicFontNL() As Font
            Get
                If mItalicFontNL Is Nothing Then mItalicFontNL = New Font(RegFontNL, FontStyle.Italic)
                Return mItalicFontNL
            End Get
        End Property
        Public ReadOnly Property BoldUnderlineFontNL() As Font
            Get
                If mBoldUnderlineFontNL Is Nothing Then mBoldUnderlineFontNL = New Font(RegFontNL, FontStyle.Bold Or FontStyle.Underline)
                Return mBoldUnderlineFontNL
            End Get
        End Property

        Public ReadOnly Property RegFontNlLrgr() As Font
            Get
                ' One quarter larger than RegFontNL, e.g. 12 pt gives 15 pt; reading this also
                ' creates RegFontNL if needed.
                If mRegFontNlLrgr Is Nothing Then mRegFontNlLrgr = New Font(DraderexNonLegacyFontName, CSng(RegFontNL.Size * 1.25), FontStyle.Regular, GraphicsUnit.Point, ZeroByte)
                Return mRegFontNlLrgr
            End Get
        End Property
        Public ReadOnly Property BoldFontNlLrgr() As Font
            Get
                If mBoldFontNlLrgr Is Nothing Then mBoldFontNlLrgr = New Font(RegFontNlLrgr, FontStyle.Bold)
                Return mBoldFontNlLrgr
            End Get
        End Property
        Public ReadOnly Property UnderlineFontNlLrgr() As Font
            Get
                If mUnderlineFontNlLrgr Is Nothing Then mUnderlineFontNlLrgr = New Font(RegFontNlLrgr, FontStyle.Underline)
                Return mUnderlineFontNlLrgr
            End Get
        End Property
        Public ReadOnly Property ItalicFontNlLrgr() As Font
            Get
                If mItalicFontNlLrgr Is Nothing Then mItalicFontNlLrgr = New Font(RegFontNlLrgr, FontStyle.Italic)
                Return mItalicFontNlLrgr
            End Get
        End Property
        Public ReadOnly Property BoldUnderlineFontNlLrgr() As Font
            Get
                If mBoldUnderlineFontNlLrgr Is Nothing Then mBoldUnderlineFontNlLrgr = New Font(RegFontNlLrgr, FontStyle.Bold Or FontStyle.Underline)
                Return mBoldUnderlineFontNlLrgr
            End Get
        End Property

        Public ReadOnly Property MsgLabelFont() As Font
            Get
                If mMsgLabelFont Is Nothing Then
                    ' Same family and size as RegFontNL, but a separate instance cached in its own
                    ' field.
                    mMsgLabelFont = New Font(DraderexNonLegacyFontName, RegFontL.Size, FontStyle.Regular, GraphicsUnit.Point, ZeroByte)
                End If
                Return mMsgLabelFont
            End Get
        End Property

        Public ReadOnly Property FunkKeysFont() As Font
            Get
                If mFunkKeysFont Is Nothing Then
                    ' Four fifths of the legacy size, e.g. 12 pt gives 9.6 pt.
                    mFunkKeysFont = New Font(DraderexNonLegacyFontName, CSng(RegFontL.Size * 0.8), FontStyle.Regular, GraphicsUnit.Point, ZeroByte)
                End If
                Return mFunkKeysFont
            End Get
        End Property
        Public ReadOnly Property FunkKeysBoldFont() As Font
            Get
                If mFunkKeysBoldFont Is Nothing Then
                    mFunkKeysBoldFont = New Font(FunkKeysFont, FontStyle.Bold)
                End If
                Return mFunkKeysBoldFont
            End Get
        End Property

        Public ReadOnly Property FunkKeysFontLrgr() As Font
            Get
                If mFunkKeysFontLrgr Is Nothing Then
                    ' Uses the full legacy point size, which is 1.25 times FunkKeysFont.
                    mFunkKeysFontLrgr = New Font(DraderexNonLegacyFontName, RegFontL.Size, FontStyle.Regular, GraphicsUnit.Point, ZeroByte)
                End If
                Return mFunkKeysFontLrgr
            End Get
        End Property
        Public ReadOnly Property FunkKeysBoldFontLrgr() As Font
            Get
                If mFunkKeysBoldFontLrgr Is Nothing Then
                    mFunkKeysBoldFontLrgr = New Font(FunkKeysFontLrgr, FontStyle.Bold)
                End If
                Return mFunkKeysBoldFontLrgr
            End Get
        End Property

        Public ReadOnly Property CharSizeL() As SizeF
            Get
                Return mCharSizeL
            End Get
        End Property


        Public ReadOnly Property PanelWidth() As Integer
            Get
                Return mPanelWidth
            End Get
        End Property
        Public ReadOnly Property PanelHeight() As Integer
            Get
                Return mPanelHeight
            End Get
        End Property
        Public ReadOnly Property ChangeFactorW() As Double
            Get
                Return mChangeFactorW
            End Get
        End Property
        Public ReadOnly Property ChangeFactorH() As Double
            Get
                Return mChangeFactorH
            End Get
        End Property


    End Class
    ''' <summary>
    ''' Grid font chosen by BuildFonts; Index equals its position in GridFontList, and CharSize
    ''' holds the per-character width and line height from Graphics.MeasureString.
    ''' </summary>
    Public Class GridFontInfo
        Private mIndex As Integer
        Private mRegFont As Font
        Private mCharSize As SizeF

        Public Sub New(ByVal _Index As Integer, _
                       ByVal _RegFont As Font, _
                       ByVal _CharSize As SizeF)
            mIndex = _Index
            mRegFont = _RegFont
            mCharSize = _CharSize
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return mIndex
            End Get
        End Property

        Public ReadOnly Property RegFont() As Font
            Get
                Return mRegFont
            End Get
        End Property

        Public ReadOnly Property CharSize() As SizeF
            Get
                Return mCharSize
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Filled once by BuildFonts, tallest first; nothing here removes entries.
    ''' </summary>
    Public Shared FontInfoList As New List(Of FontInfo)
    Public Shared GridFontList As New List(Of GridFontInfo)

    ''' <summary>
    ''' Fractions of the lesser screen dimension that give, in pixels, the smallest and largest grid
    ''' heights kept and the heights the min auto and standard fonts aim for; e.g. 1080 gives min
    ''' 11, min auto 19, standard 22, max 30.
    ''' </summary>
    Public Const MinGridCharPctOfScreen As Single = 0.01
    Public Const MinAutoGridCharPctOfScreen As Single = 0.018

    Public Const StdGridCharPctOfScreen As Single = 0.02

    Public Const MaxGridCharPctOfScreen As Single = 0.028

    ''' <summary>
    ''' Index into GridFontList of the standard grid font; BuildFonts sets the field directly, so no
    ''' event is raised then.
    ''' </summary>
    Private Shared mStdGridFontIndex As Integer
    ''' <summary>
    ''' Raised by the StdGridFontIndex setter with the requested change, measured before clamping.
    ''' </summary>
    Public Shared Event StdGridFontIndexChanged(ByVal ChangeBy As Integer)
    Private Shared mMinAutoFontIndex As Integer

    Public Shared Property StdGridFontIndex() As Integer
        Get
            Return mStdGridFontIndex
        End Get
        Set(ByVal value As Integer)
            ' The change comes from the requested value; e.g. with 20 grid fonts, std at 18 and
            ' value 25, ChangeBy is 7, the index clamps to 19, and min auto shifts by 7 and is
            ' then clamped.
            Dim ChangeBy As Integer = value - mStdGridFontIndex
            mStdGridFontIndex = value
            If mStdGridFontIndex < 0 Then
                mStdGridFontIndex = 0
            ElseIf mStdGridFontIndex > GridFontList.Count - 1 Then
                mStdGridFontIndex = GridFontList.Count - 1
            End If
            'Now adjust the min auto font so the choosen standard font size is not below it.
            mMinAutoFontIndex += ChangeBy
            ' Shifting by the same amount keeps the gap between the two indices unless min auto
            ' reaches either end; e.g. std 5 and min auto 8, setting 3 moves min auto to 6.
            If mMinAutoFontIndex < 0 Then
                mMinAutoFontIndex = 0
            ElseIf mMinAutoFontIndex > GridFontList.Count - 1 Then
                mMinAutoFontIndex = GridFontList.Count - 1
            End If
            RaiseEvent StdGridFontIndexChanged(ChangeBy)
        End Set
    End Property
    ''' <summary>
    ''' Unlike StdGridFontIndex, this setter stores the value as given, with no clamping and no
    ''' event.
    ''' </summary>
    Public Shared Property MinAutoFontIndex() As Integer
        Get
            Return mMinAutoFontIndex
        End Get
        Set(ByVal value As Integer)
            mMinAutoFontIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True only when both passes finish; a missing font shows a message and returns False,
    ''' and any thrown error is caught, shown with its details and also yields False.
    ''' </summary>
    Public Shared Function BuildFonts() As Boolean
        Dim HasLegacyFont As Boolean = False
        Dim FontsBuilt As Boolean = False
        Dim FontList() As FontFamily
        Dim LblFontSize As Decimal
        Dim msr As New DRADEREXStringMeasurement()
        Try
            ' A second call would append duplicate entries, so it is refused; the throw lands in
            ' the Catch, and the function returns False with the lists unchanged.
            If FontInfoList.Count > 0 Then Throw New Exception("Common:BuildFonts was called more than once.")
            FontList = FontFamily.Families
            For fi As Integer = 0 To FontList.Length - 1
                Dim fam As FontFamily = FontList(fi)
                ' ToUpper makes the prefix match case-insensitive, and any family whose name
                ' merely starts with the constant counts.
                If fam.Name.ToUpper.StartsWith(DraderexLegacyFontName) Then
                    HasLegacyFont = True
                    Exit For
                End If
            Next fi
            If Not HasLegacyFont Then
                O.XtraMessageBox.Show("The DRADEREX font is not available. Please reboot your workstation. If that does not correct the problem please contact DRADEREX for assistance." & vbCrLf & vbCrLf & _
                    " The specific errors is: ", "Missing Font!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Exit Function returns the function's default value, False.
                Exit Function
            Else

                'we can detemine the power at which the font is drawn · by taking
                'a string of character of which we know the number of pixels 
                'contains and then measure the length of this string at different 
                'font sizes; then we divide 100 with the number measured and
                'we get our power resolution: 

                msr.Control = New Label
                Dim FontIndex As Integer = 0
                ' The measured width of this run is divided by its length to get a per-character
                ' width.
                Const FontTestText As String = "MMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMMM" ': 40 wide
                ' The 9999 start ensures the first size is always recorded.
                Dim LastFontHeight As Integer = 9999
                Dim unkeptFnt As Font = Nothing
                ' A Decimal loop variable keeps the 0.05 steps exact, giving 786 sizes from 40.75
                ' down to 1.5.
                For LblFontSize = 40.75 To 1.5 Step -0.05
                    msr.Control.Font = New Font(DraderexLegacyFontName, Convert.ToSingle(LblFontSize), FontStyle.Regular, GraphicsUnit.Point, 0)
                    ' A font that was not recorded is no longer held by the label once the new
                    ' font is assigned, so it is disposed here.
                    If unkeptFnt IsNot Nothing Then unkeptFnt.Dispose()
                    Dim sz As Size = msr.Measure("M")
                    ' GDI+ substitutes another family when the requested one cannot be used, and
                    ' this name check detects the substitution.
                    If Not msr.Control.Font.Name = DraderexLegacyFontName Then Throw New Exception("Requested DRADEREX01 font but got something else.")
                    ' A size is recorded only when its height drops below 99% of the last recorded
                    ' height, so runs of sizes with the same pixel height keep only the first,
                    ' largest, of them; e.g. after a 20 px record, 19 px is kept but another 20 px
                    ' is not.
                    If sz.Height < LastFontHeight * 0.99 Then
                        LastFontHeight = sz.Height
                        Dim charSz As SizeF = msr.Measure(FontTestText)
                        charSz.Width = charSz.Width / FontTestText.Length
                        ' E.g. a 10 by 20 cell gives factors of 1.25, so the panel becomes 825 by
                        ' CInt(582.5), which is 582 because CInt rounds halves to even.
                        Dim chgFctrW As Double = charSz.Width / 8
                        Dim chgFctrH As Double = charSz.Height / 16
                        Dim pw As Integer = CInt(660 * chgFctrW)
                        Dim ph As Integer = CInt(466 * chgFctrH)
                        Dim fi As New FontInfo(FontIndex, msr.Control.Font, charSz, pw, ph, chgFctrW, chgFctrH)
                        FontInfoList.Add(fi)
                        FontIndex += 1
                        ' Clearing this keeps the recorded font, now held by FontInfoList, from
                        ' being disposed on the next pass.
                        unkeptFnt = Nothing
                    Else
                        unkeptFnt = msr.Control.Font
                    End If
                Next LblFontSize

                ' Fewer than ten distinct heights is treated as a broken install.
                If FontInfoList.Count < 10 Then Throw New Exception("The DRADEREX01 font is not properly installed. It is in the list of fonts but does not available for use.")

                'Now add the Non-Legacy fonts.
                Dim LesserOf As Integer = GetLesserOfScreenHeightOrWidth()
                Dim MinVal As Integer = CInt(LesserOf * MinGridCharPctOfScreen)
                Dim MinAutoVal As Integer = CInt(LesserOf * MinAutoGridCharPctOfScreen)
                Dim StdVal As Integer = CInt(LesserOf * StdGridCharPctOfScreen)
                Dim MaxVal As Integer = CInt(LesserOf * MaxGridCharPctOfScreen)

                ' A GridCtl.txt in the current working directory replaces the four default
                ' fractions.
                If IO.File.Exists("GridCtl.txt") Then
                    Dim s As String = IO.File.ReadAllText("GridCtl.txt")
                    Dim strs() As String = s.Split(Convert.ToChar(","))
                    ' The file needs exactly four comma-separated values. The first sets min, the
                    ' second min auto, the third standard and the fourth max. CSng parses with the
                    ' current culture. A value it cannot parse throws
                    ' into the outer Catch, so BuildFonts returns False.
                    If strs.Length = 4 Then
                        MinVal = CInt(LesserOf * CSng(strs(0)))
                        MinAutoVal = CInt(LesserOf * CSng(strs(1)))
                        StdVal = CInt(LesserOf * CSng(strs(2)))
                        MaxVal = CInt(LesserOf * CSng(strs(3)))
                    End If
                End If
                ' These 999 sentinels exceed any real pixel difference, so the first kept font
                ' becomes the initial best for both targets.
                Dim MinStdDiff As Integer = 999
                Dim MinMinAutoDiff As Integer = 999
                Dim df As Integer
                Dim lastSz As Size
                FontIndex = 0
                Dim lastFnt As Font = Nothing
                ' Marks that the previous step's font went into GridFontList and so must not be
                ' disposed.
                Dim keptLast As Boolean = False
                LastFontHeight = 9999
                ' Second pass over the same sizes, one step behind: when the height drops, the
                ' font considered is the previous step's, the smallest point size still at the old
                ' height.
                For LblFontSize = 40.75 To 1.5 Step -0.05
                    msr.Control.Font = New Font(DraderexNonLegacyFontName, Convert.ToSingle(LblFontSize), FontStyle.Regular, GraphicsUnit.Point, 0)
                    Dim sz As Size = msr.Measure("M")
                    If sz.Height < LastFontHeight * 0.99 Then
                        If Not lastFnt Is Nothing Then
                            ' Only heights in the MinVal to MaxVal band are kept, and FontIndex
                            ' counts only kept fonts, so indices match positions in GridFontList.
                            If lastSz.Height >= MinVal AndAlso lastSz.Height <= MaxVal Then
                                Dim charSz As SizeF
                                ' Graphics.MeasureString gives fractional sizes for the stored
                                ' CharSize, unlike the integer Size from msr.
                                Using g As Graphics = msr.Control.CreateGraphics
                                    charSz = g.MeasureString(FontTestText, lastFnt)
                                End Using
                                charSz.Width = charSz.Width / FontTestText.Length
                                Dim fi As New GridFontInfo(FontIndex, lastFnt, charSz)
                                GridFontList.Add(fi)
                                keptLast = True
                                df = Math.Abs(StdVal - lastSz.Height)
                                ' Strict less-than keeps the earlier, taller, font on a tie; e.g.
                                ' with StdVal 22, fonts at 23 and 21 px both differ by 1, and the
                                ' 23 px one stays standard.
                                If df < MinStdDiff Then
                                    MinStdDiff = df
                                    mStdGridFontIndex = FontIndex
                                End If
                                df = Math.Abs(MinAutoVal - lastSz.Height)
                                If df < MinMinAutoDiff Then
                                    MinMinAutoDiff = df
                                    mMinAutoFontIndex = FontIndex
                                End If
                                FontIndex += 1
                            End If
                        End If
                        LastFontHeight = sz.Height
                    End If
                    ' Each font the label is about to drop is disposed unless it was just added to
                    ' GridFontList.
                    If lastFnt IsNot Nothing AndAlso Not keptLast Then lastFnt.Dispose()
                    keptLast = False
                    lastSz = sz
                    lastFnt = msr.Control.Font
                Next LblFontSize
                FontsBuilt = True
            End If
        Catch ex As Exception
            O.XtraMessageBox.Show("The DRADEREX font is not available. Please reboot your workstation. If that does not correct the problem please contact DRADEREX for assistance." & vbCrLf & vbCrLf & _
                " The specific errors is: " & ex.ToString, "Problem with DRADEREX Font!", _
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try
        Return FontsBuilt
    End Function

    ''' <summary>
    ''' Walks FontInfoList tallest first and stops at the first entry that is no closer, relying on
    ''' the height order; e.g. on a 1080 px screen, 0.02 targets 21.6 px. Returns 0 when the list is
    ''' empty.
    ''' </summary>
    Public Shared Function GetFontIndexBasedOnPercentScreenHeight(ByVal PercentScreenHeight As Single) As Integer
        Dim BestIndex As Integer
        Dim ms As Single = GetLesserOfScreenHeightOrWidth() * PercentScreenHeight
        Dim bestDiff As Single = 9999
        For Each fi As FontInfo In FontInfoList
            Dim df As Single = Math.Abs(fi.CharSizeL.Height - ms)
            If df < bestDiff Then
                bestDiff = df
                BestIndex = fi.Index
            Else : Exit For
            End If
        Next fi
        Return BestIndex
    End Function
    Public Shared Function GetPercentScreenHeightBasedOnFontIndex(ByVal FontIndex As Integer) As Single
        ' Inverse of the lookup above; an index outside the list throws
        ' ArgumentOutOfRangeException.
        Return FontInfoList(FontIndex).CharSizeL.Height / GetLesserOfScreenHeightOrWidth()
    End Function
    ''' <summary>
    ''' Same early-stopping nearest-height search, over GridFontList heights from MeasureString.
    ''' </summary>
    Public Shared Function GetGridFontIndexBasedOnPercentScreenHeight(ByVal PercentScreenHeight As Single) As Integer
        Dim BestIndex As Integer
        Dim ms As Single = GetLesserOfScreenHeightOrWidth() * PercentScreenHeight
        Dim bestDiff As Single = 9999
        For Each fi As GridFontInfo In GridFontList
            Dim df As Single = Math.Abs(fi.CharSize.Height - ms)
            If df < bestDiff Then
                bestDiff = df
                BestIndex = fi.Index
            Else : Exit For
            End If
        Next fi
        Return BestIndex
    End Function
    Public Shared Function GetPercentScreenHeightBasedOnGridFontIndex(ByVal FontIndex As Integer) As Single
        Return GridFontList(FontIndex).CharSize.Height / GetLesserOfScreenHeightOrWidth()
    End Function
    Public Shared Function GetLesserOfScreenHeightOrWidth() As Integer
        ' Uses the screen that holds the centre of cUtils.MdiMainForm, so results follow that form
        ' between monitors; e.g. 1920 by 1080 gives 1080.
        Dim s As Rectangle = GetScreenBoundsFormIsOn(cUtils.MdiMainForm)
        Return If(s.Height < s.Width, s.Height, s.Width)
    End Function
    Public Shared Function GetScreenBoundsFormIsOn(ByVal Frm As System.Windows.Forms.Form) As System.Drawing.Rectangle
        ' Centre of the form from its Left, Top, Width and Height, with CInt rounding halves to
        ' even.
        Dim p As Point = New Point(CInt(Frm.Left + Frm.Width / 2), CInt(Frm.Top + Frm.Height / 2))
        Return Screen.GetBounds(p)
    End Function
    Public Shared Function GetScreenWorkingAreaFormIsOn(ByVal Frm As System.Windows.Forms.Form) As System.Drawing.Rectangle
        Dim p As Point = New Point(CInt(Frm.Left + Frm.Width / 2), CInt(Frm.Top + Frm.Height / 2))
        ' The working area leaves out taskbars and docked toolbars, unlike the full bounds.
        Return Screen.GetWorkingArea(p)
    End Function
    ''' <summary>
    ''' Finds the nearest RegFontNL point size with the same early stop; each entry visited creates
    ''' and caches its RegFontNL. Returns Nothing on an empty list.
    ''' </summary>
    Public Shared Function GetNlFontBasedOnFontSize(ByVal FontSize As Single) As Font
        Dim bestDiff As Single = 9999
        Dim bestFont As Font = Nothing
        For Each fi As FontInfo In FontInfoList
            Dim df As Single = Math.Abs(fi.RegFontNL.Size - FontSize)
            If df < bestDiff Then
                bestDiff = df
                bestFont = fi.RegFontNL
            Else : Exit For
            End If
        Next fi
        Return bestFont
    End Function
End Class

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.Management
Imports Svg
Imports DevExpress.XtraEditors

''' <summary>
''' Mixes shared application state, which lasts for the whole process, with instance helpers.
''' The instance methods and Files need a cUtils instance.
''' </summary>
Public Class cUtils
    ' constants 
    Public Const FIELD_SEP As Char = Chr(28)
    ''' <summary>
    ''' FIELD_SEP ends each field and ROW_SEP ends each row in the table strings read by
    ''' TableToArray. ConvertNullsToString shows them as [ and ].
    ''' </summary>
    Public Const ROW_SEP As Char = Chr(30)

    ' public properties
    Public Files As New FileStuff
    Public Shared mShowFocusedControls As Boolean
    Public Delegate Function IsFormLegacyDelegate(f As Form) As Boolean
    Public Shared LastScreenDataFromServer As Date

    ' private variables
    Private Shared mCrntDraderexForm As Form
    Private Shared _DpiScaleUpFactor, _DpiScaleDownFactor As Single
    Private Shared _RunningUnderDebug, _AutoFullScreen As Boolean
    Private Shared mAppIsClosing As Boolean
    Private Shared mCrntMenuOpt As String
    Private Shared mCrntFormFileName As String
    Private Shared mCrntScreenName As String
    Private Shared mMdiMainForm As Form
    Private Shared mConnection As Connection
    Private Shared mPgmsDB As DataPervasive
    Private Shared mAcntDB As DataPervasive
    Private Shared mIsFormLegacy As IsFormLegacyDelegate
    Private Shared mDotsPerInchY As Integer
    Private Shared mDotsPerInchX As Integer
    Private Shared mScreenBounds As Rectangle
    Private Shared mDoingGarbageCollection As Boolean
    Private Const VK_INSERT As Integer = &H2D
    Private Const VK_CAPITAL As Integer = 20
    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

#Region "Keyboard Variables, Events, Shared Fields and Properties"
    Public Shared ProcsToKillIfNecessary As New List(Of System.Diagnostics.Process)
    Public Delegate Sub onKeyboardIconShouldBeVisibleChangedEventHandler(KeyboardIconShouldBeVisible As Boolean)
    Public Shared KeyboardIcon As Bitmap = CType(My.Resources.ResourceManager.GetObject("Keyboard"), Bitmap)
    Public Shared FullscreenToggle As Bitmap = CType(My.Resources.ResourceManager.GetObject("FullScreenToggle"), Bitmap)

    Public Shared Event onKeyboardIconShouldBeVisibleChanged As onKeyboardIconShouldBeVisibleChangedEventHandler
    Private Shared mKeyboardIconShouldBeVisible As Boolean = True 'default to true
    Public Shared Property KeyboardIconShouldBeVisible() As Boolean
        Get
            Return mKeyboardIconShouldBeVisible
        End Get
        Set(ByVal value As Boolean)
            mKeyboardIconShouldBeVisible = value
            ' Raised on every assignment, even when the value is unchanged.
            RaiseEvent onKeyboardIconShouldBeVisibleChanged(mKeyboardIconShouldBeVisible)
        End Set
    End Property

    Public Shared ReadOnly Property ShowKeyboardOnThisClickEvent() As Boolean
        Get
            ' True only when showing the keyboard on touch is enabled and the click did not
            ' come from a mouse. Under debug, mouse clicks also qualify.
            Return mShowKeyboardWhenFieldTouched AndAlso
             (GetMouseEventSource() <> MouseEventSource.Mouse OrElse RunningUnderDebug)
        End Get
    End Property
    Private Shared mLastUserActivity As Date
    Public Shared ReadOnly Property LastUserActivity() As Date
        Get
            Return mLastUserActivity
        End Get
    End Property
    Public Shared Sub UpdateLastUserActiveDateAndTime()
        mLastUserActivity = GetDateTime
    End Sub
    <DllImport("user32.dll", EntryPoint:="GetMessageExtraInfo")> _
    Private Shared Function GetMessageExtraInfo() As UInteger
    End Function
    Public Enum MouseEventSource
        Mouse
        Pen
        Touch
    End Enum
    Public Shared Function GetMouseEventSource() As MouseEventSource
        Dim Extra As UInteger = GetMessageExtraInfo()
        ' Windows puts a fixed signature in the upper 24 bits of the message extra info only
        ' when it builds the mouse message from pen or touch input. Any other value counts as
        ' a real mouse, and bit 0x80 then tells touch from pen. The value belongs to the
        ' message this thread read last, so call this while that click is being handled.
        If (Extra And &HFFFFFF00UI) <> &HFF515700UI Then Return MouseEventSource.Mouse
        Return If((Extra And &H80) = &H80, MouseEventSource.Touch, MouseEventSource.Pen)
    End Function
    Private Shared mShowKeyboardWhenFieldTouched As Boolean = True 'default to true
    Public Shared Property ShowKeyboardWhenFieldTouched() As Boolean
        Get
            Return mShowKeyboardWhenFieldTouched
        End Get
        Set(ByVal value As Boolean)
            mShowKeyboardWhenFieldTouched = value
        End Set
    End Property
#End Region
    Public Shared Property CrntDraderexForm() As Form
        Get
            Return mCrntDraderexForm
        End Get
        Set(ByVal value As Form)
            mCrntDraderexForm = value
        End Set
    End Property
    ''' <summary>
    ''' The old name of CrntDraderexForm.
    ''' </summary>
    Public Shared Property CrntAmsForm() As Form
        Get
            Return CrntDraderexForm
        End Get
        Set(ByVal value As Form)
            CrntDraderexForm = value
        End Set
    End Property
    ''' <summary>
    ''' The screen's DPI against the 96 DPI the forms are laid out for: 1 at 96 DPI, 1.5 at 144.
    ''' </summary>
    Public Shared Function GetDpiDiff() As Double
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiX / 96.0
        End Using
    End Function
    Public Shared Property DpiScaleUpFactor() As Single
        Get
            Return _DpiScaleUpFactor
        End Get
        Set(ByVal value As Single)
            _DpiScaleUpFactor = value
        End Set
    End Property
    Public Shared Property DpiScaleDownFactor() As Single
        Get
            Return _DpiScaleDownFactor
        End Get
        Set(ByVal value As Single)
            _DpiScaleDownFactor = value
        End Set
    End Property
    Public Shared ReadOnly Property GetDateTime() As Date
        <System.Diagnostics.DebuggerStepThroughAttribute()> _
        Get
            Return Now
        End Get
    End Property
    Public Shared Property RunningUnderDebug() As Boolean
        Get
            Return _RunningUnderDebug
        End Get
        Set(ByVal value As Boolean)
            _RunningUnderDebug = value
        End Set
    End Property
    Public Shared Property AutoFullScreen As Boolean
        Get
            Return _AutoFullScreen
        End Get
        Set(ByVal value As Boolean)
            _AutoFullScreen = value
        End Set
    End Property
    Public Shared Property AppIsClosing() As Boolean
        Get
            Return mAppIsClosing
        End Get
        Set(ByVal value As Boolean)
            mAppIsClosing = value
        End Set
    End Property
    Public Shared Property CrntMenuOpt() As String
        Get
            Return mCrntMenuOpt
        End Get
        Set(ByVal value As String)
            mCrntMenuOpt = value
        End Set
    End Property
    Public Shared Property CrntFormFileName() As String
        Get
            Return mCrntFormFileName
        End Get
        Set(ByVal value As String)
            mCrntFormFileName = value
        End Set
    End Property
    Public Shared Property CrntScreenName() As String
        Get
            Return mCrntScreenName
        End Get
        Set(ByVal value As String)
            mCrntScreenName = value
        End Set
    End Property
    Public Shared Property MdiMainForm() As Form
        Get
            ' When the main form was set and has since been disposed, this getter shows a message,
            ' reports to the server, calls GarreFenDlg.DeQueLogFileRecords and asks the
            ' application to exit. Application.Exit does not end the current call, so callers
            ' still get Nothing back and must not dereference it. A program that never set a
            ' main form (the launcher, the setup) gets Nothing, which the callers test for.
            If mMdiMainForm IsNot Nothing AndAlso mMdiMainForm.IsDisposed Then
                Dim sMsg As String = "The Main Form (mdiMain) has become unavailable. The program can not continue."
                MessageBox.Show(sMsg, "Fatal Error in .NET runtime", MessageBoxButtons.OK, MessageBoxIcon.Error)
                GarreFenDlg.ErrorToServerOnly(sMsg)
                GarreFenDlg.DeQueLogFileRecords()
                Application.Exit()
                Return Nothing
            End If
            Return mMdiMainForm
        End Get
        Set(ByVal value As Form)
            mMdiMainForm = value
        End Set
    End Property
    Public Shared Property Connection() As Connection
        Get
            Return mConnection
        End Get
        Set(ByVal value As Connection)
            mConnection = value
        End Set
    End Property
    Public Shared Property PgmsDB() As DataPervasive
        Get
            Return mPgmsDB
        End Get
        Set(ByVal value As DataPervasive)
            mPgmsDB = value
        End Set
    End Property
    Public Shared Property AcntDB() As DataPervasive
        Get
            Return mAcntDB
        End Get
        Set(ByVal value As DataPervasive)
            mAcntDB = value
        End Set
    End Property
    Public Shared Property IsFormLegacy() As IsFormLegacyDelegate
        Get
            Return mIsFormLegacy
        End Get
        Set(ByVal value As IsFormLegacyDelegate)
            mIsFormLegacy = value
        End Set
    End Property
    Public Shared Property DotsPerInchY() As Integer
        Get
            Return mDotsPerInchY
        End Get
        Set(ByVal value As Integer)
            mDotsPerInchY = value
        End Set
    End Property
    Public Shared Property DotsPerInchX() As Integer
        Get
            Return mDotsPerInchX
        End Get
        Set(ByVal value As Integer)
            mDotsPerInchX = value
        End Set
    End Property
    Public Shared Property ScreenBounds() As Rectangle
        Get
            Return mScreenBounds
        End Get
        Set(ByVal value As Rectangle)
            mScreenBounds = value
        End Set
    End Property
    Public Shared Property DoingGarbageCollection() As Boolean
        Get
            Return mDoingGarbageCollection
        End Get
        Set(ByVal value As Boolean)
            mDoingGarbageCollection = value
        End Set
    End Property

    ' public methods

    '   VB NET conversion functions
    Public Function InstrTbl(ByVal Start As Integer, ByVal Source As String, ByVal Table As String, Optional ByVal Include As Boolean = True, Optional ByVal CaseInsensitive As Boolean = False) As Integer

        ' Find the first occurence of a char from "Table" or if Include is false,
        ' find the first occurence of a char that's not in "Table" 
        ' Start is zero based, the return value is zero based - just like the InStr function

        Dim re As Regex
        Dim m As Match
        Dim RegexTable As String
        Dim RegexOpt As RegexOptions

        If Include Then
            ' Table goes into a regex character class unchanged, so ], \, ^ and - keep their
            ' class meaning and the caller must escape them when they are meant literally. An
            ' empty Table gives an unterminated class and the Regex constructor throws, and a
            ' Start greater than Source.Length throws in Match. Example: InstrTbl(0, "ab1c",
            ' "0-9") returns 2; with Include False it returns 0.
            RegexTable = "[" & Table & "]"
        Else
            RegexTable = "[^" & Table & "]"
        End If

        If CaseInsensitive Then
            RegexOpt = RegexOptions.IgnoreCase
        End If

        re = New Regex(RegexTable, RegexOpt)
        m = re.Match(Source, Start)
        If m.Success Then
            Return m.Index
        Else
            Return -1
        End If

    End Function

    Public Function InstrTblRev(ByVal Start As Integer, ByVal Source As String, ByVal Table As String, Optional ByVal Include As Boolean = True, Optional ByVal CaseInsensitive As Boolean = False) As Integer

        ' Find the first occurence of a char from "Table" or if Include is false,
        ' find the first occurence of a char that's not in "Table" 
        ' Reverse version of InstrTbl, searches from the end of the string.
        ' Start is zero based, the return value is zero based - just like the InstrRev function

        Dim re As Regex
        Dim m As Match
        Dim RegexTable As String
        Dim RegexOpt As RegexOptions

        If Include Then
            RegexTable = "[" & Table & "]"
        Else
            RegexTable = "[^" & Table & "]"
        End If

        If CaseInsensitive Then
            RegexOpt = RegexOptions.IgnoreCase
        End If

        re = New Regex(RegexTable, RegexOpt)

        '   I first tried specifing RegexOptions.RightToLeft in the constructor,
        '   but it does not work when using m = re.Match(Source, Start).
        '   Start is the begin of the search, not the end. Ugh!
        '   So I just reversed the string liked the Instr function is " meant " to operate.

        Source = StrReverse(Source)
        ' The reversed search starts just after the reversed position of Start, so the
        ' character at Start is never tested; positions Start-1 down to 0 are. Any Start
        ' outside 0..Length-1, including -1, searches the whole string. Example with Source
        ' "a1b2" and Table "0-9": Start 3 gives a reversed start of 1 and a match at reversed
        ' index 2, so the result is 4-2-1 = 1. Start -1 returns 3.
        If Start >= 0 And Start < Source.Length Then
            Start = Source.Length - Start
        Else
            Start = 0
        End If
        m = re.Match(Source, Start)
        If m.Success Then
            ' Maps the index in the reversed string back to the original: original index =
            ' Length - reversed index - 1.
            Return Source.Length - m.Index - 1
        Else
            Return -1
        End If

    End Function

    Public Function ValidateVBName(ByVal VBName As String, Optional ByVal acceptDots As Boolean = False) As Boolean

        ' This function is used to verify that a string can be used as a Visual
        ' Basic variable name, without requiring [] to be "bookmarked".
        '
        ' First character must be underscore or a letter.
        '
        ' Second and further characters must be underscore, letter, or digit.
        '
        ' Disallow any name which is longer than 255 characters.  (Visual Basic
        ' entry will reject such a long name anyway when opening or saving.)
        '
        ' acceptDots parameter was added to allow for Table/Script names which are Dot-Prefixed.

        If (VBName Is Nothing) OrElse (VBName.Length = 0) OrElse (VBName.Length > 255) Then
            Return False
        End If
        ' This check comes before the regex, so consecutive dots are refused even when
        ' acceptDots allows single ones. The pattern still lets a name end with a dot.
        ' IgnoreCase makes [A-Z_] accept lowercase first letters, and a leading digit or dot
        ' is always refused.
        If VBName.IndexOf("..") >= 0 Then
            Return False
        End If
        Dim acceptableCharacters As String = "^[A-Z_][A-Za-z0-9_]*$"
        If acceptDots Then
            acceptableCharacters = "^[A-Z_][A-Za-z0-9_.]*$"
        End If

        Dim re As New Regex(acceptableCharacters, RegexOptions.IgnoreCase)
        Return re.IsMatch(VBName)

    End Function

    Public Function ExplodeString(ByVal Source As String, Optional ByVal fillChar As Char = " ") As String

        ' insert the specified character between EVERY letter
        ' fillchar is defaulted to a space

        Dim SB As StringBuilder
        Dim i As Integer

        If Source Is Nothing OrElse Source.Length = 0 Then
            Return ""
        End If

        ' Example: "abc" with the default fill gives "a b c". The builder reserves 2n
        ' characters for a result of 2n-1.
        SB = New StringBuilder(Source.Length * 2)
        SB.Append(Source(0))

        For i = 1 To Source.Length - 1
            SB.Append(fillChar)
            SB.Append(Source(i))
        Next

        Return SB.ToString()

    End Function

    Public Function ReplicateString(ByVal Source As String, ByVal Times As Integer) As String

        ' returns a string repeated 'Times' times.

        Dim SB As New StringBuilder(Source.Length * Times)
        Dim i As Integer

        For i = 1 To Times
            SB.Append(Source)
        Next

        Return SB.ToString()

    End Function

    Public Shared Function WouldBeVisible(ByVal ctl As Control) As Boolean
        ' GetState is non-public. GetState(2) reads the control's own visible flag, which
        ' stays set while a parent is hidden. Visible is False whenever any parent is hidden,
        ' so it is used only when reflection finds no GetState.
        Dim MtdInfo As MethodInfo = ctl.GetType().GetMethod("GetState", BindingFlags.Instance Or BindingFlags.NonPublic)
        If MtdInfo Is Nothing Then
            Return ctl.Visible
        End If
        Dim args(0) As Object
        args(0) = 2 ' State Visible
        Return CBool(MtdInfo.Invoke(ctl, args))
    End Function

    Public Function CompareValue(ByVal value As Object, ByVal ParamArray valueList() As Object) As Integer

        ' This would be better if it could determine where the value "falls" 
        ' within valueList, rather than returning it's array index.

        Return Array.IndexOf(valueList, value) + 1 ' add 1 so less than returns negative, equal to returns zero, and greater than returns positive

    End Function

    Public Function StringToCode(ByVal Source As String) As String

        ' takes an arbitrary string and returns a VB.Net code phrase which will duplicate the string when
        ' executed.
        '
        ' examples:
        '		IN:						OUT:
        '	AMSNET						"AMSNET"
        '	DRADEREX"NET						"DRADEREX" & Chr(34) & "NET"
        '	C:\DRADEREX\AMSNET.EXE			"C:\DRADEREX\AMSNET.EXE"
        '	Line1[crlf]Line2			"Line1" & ControlChars.CrLf & "Line2"
        '

        Dim SB As New StringBuilder
        Dim i As Integer
        Dim AddingString As Boolean
        Dim Ch As Char
        Dim LastCharStringed As Boolean

        If Source Is Nothing OrElse Source.Length = 0 Then
            Return """"""
        End If

        For i = 0 To Source.Length - 1

            Ch = Source.Chars(i)

            ' Every non-control character, non-ASCII ones included, stays inside the quoted
            ' literal. Only control characters become ControlChars or Chr() terms.
            If Not Char.IsControl(Ch) Then

                If Not AddingString Then
                    SB.Append("""")
                    AddingString = True
                End If

                SB.Append(Ch)

                'double up on embedded double quotes
                If Ch = """" Then
                    SB.Append(Ch)
                End If

                LastCharStringed = False

            Else

                If AddingString Then
                    SB.Append(""" & ")
                    AddingString = False
                End If

                Select Case Asc(Ch)
                    Case 0 : SB.Append("ControlChars.NullChar & ")
                    Case 13 : SB.Append("ControlChars.Cr & ")
                    Case 10 : SB.Append("ControlChars.Lf & ")
                    Case 9 : SB.Append("ControlChars.Tab & ")
                    Case Else : SB.Append("Chr(") : SB.Append(Asc(Ch).ToString) : SB.Append(") & ")
                End Select

                LastCharStringed = True

            End If

        Next

        If AddingString Then
            SB.Append("""")
        ElseIf LastCharStringed Then
            ' A trailing control character leaves " & " at the end, and these three characters
            ' are cut. Example: "A" followed by a Tab becomes "A" & ControlChars.Tab.
            SB.Remove(SB.Length - 3, 3)
        End If

        ' This merge runs last because Cr and Lf are emitted as separate terms as they are
        ' met.
        Return SB.ToString().Replace("ControlChars.Cr & ControlChars.Lf", "ControlChars.CrLf")

    End Function

    Public Function HasDuplicateValues(ByVal arr As System.Array) As Boolean

        ' returns wether any array values are duplicated.  speed is O(n)

        Dim HT As New Hashtable(arr.Length * 2)
        Dim i As Integer
        Dim v As Object

        For i = 0 To arr.Length - 1
            v = arr.GetValue(i)
            ' Hashtable compares with Equals and GetHashCode, so a boxed 1 and 1L count as
            ' different values, and a Nothing element makes Contains throw. With no duplicate
            ' the function falls through and returns the default False.
            If HT.Contains(v) Then
                Return True
            Else
                HT.Add(v, Nothing)
            End If
        Next

    End Function

    Public Function FilterDuplicates(ByVal arr As System.Array) As Integer

        ' removes duplicate values from an array - nulls out all but first occurance, and
        ' moves down the other values to fill the nulls.
        ' speed is O(n) 

        Dim HT As New Hashtable(arr.Length * 2)
        Dim i As Integer
        Dim v As Object
        Dim GapSize As Integer

        For i = 0 To arr.Length - 1
            v = arr.GetValue(i)
            ' The first occurrence of each value is kept and later unique values slide down
            ' over the gaps. Order is preserved and the freed slots end up at the tail, set to
            ' Nothing. Example: {A, B, A, C} becomes {A, B, C, Nothing} and 1 is returned. A
            ' Nothing already in the array makes Contains throw.
            If HT.Contains(v) Then
                arr.SetValue(Nothing, i)
                GapSize += 1
            Else
                HT.Add(v, Nothing)
                If GapSize > 0 Then
                    arr.SetValue(v, i - GapSize)
                    arr.SetValue(Nothing, i)
                End If
            End If
        Next

        Return GapSize

    End Function

    Public Function FormatSize(ByVal SizeInBytes As Double) As String

        ' Takes a size in bytes, and returns a formatted string in Bytes, Kb, or Mb

        If SizeInBytes < 1024 Then
            Return String.Format("{0:N0} B", SizeInBytes)
        ElseIf SizeInBytes < 1024 * 1024 Then
            Return String.Format("{0:N2} KB", SizeInBytes / 1024)
        Else
            Return String.Format("{0:N2} MB", SizeInBytes / (1024 * 1024))
        End If

    End Function

    Public Function FixPath(ByVal sInPath As String) As String

        ' this function make sure the directory ends with \

        If Right$(sInPath, 1) <> "\" Then
            FixPath = sInPath & "\"
        Else
            FixPath = sInPath
        End If

    End Function

    Public Sub HourGlass()
        ' turn on the cursor the hourglass as you start a time-consuming process
        Cursor.Current = Cursors.WaitCursor
        Cursor.Show()
    End Sub

    Public Sub GetAssemblyInfo()

        ' Demonstrates how to retrieve assembly information when you
        ' have only a string that has the assembly name.  Also demonstrates
        '  how to enumerate through all assemblies in current application domain
        ' Must add a reference to System
        ' Must add imports to System.Threading;

        Dim asms As Assembly() = Thread.GetDomain().GetAssemblies()
        Dim asm As Assembly = Nothing
        Dim i As Integer
        For i = 0 To asms.Length - 1
            If [String].Compare(asms(i).GetName().Name, "MyAssembly") = 0 Then
                ' assign to variable asm if you want to access it
                ' outside the scope of this loop
                asm = asms(i)
            End If
        Next


    End Sub
    Public Sub CenterFormOnForm(ByVal f As Form, ByVal fParent As Form)

    End Sub

    Public Sub CenterFormOnScreen(ByVal f As Form)

        ' centers an MDI child form in the available area os the screen

        Try
            Dim rcWorkArea As Rectangle

            rcWorkArea = Screen.PrimaryScreen.WorkingArea
            ' The form is centred inside a rectangle the size of the primary screen's working
            ' area, anchored at 0,0; the working area's own X and Y are not added. Example: a
            ' 1920x1040 working area and an 800x600 form give (560, 220).
            f.SetBounds((rcWorkArea.Width - f.Width) \ 2, (rcWorkArea.Height - f.Height) \ 2, f.Width, f.Height)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred Centering a Form on the Screen.", ex)
        Finally

        End Try

    End Sub

    Public Sub CenterFormOnControl(ByVal f As Form, ByVal ctl As Control)

        ' Centers a form to a control

        Try
            Dim pt As Point
            With ctl
                pt = .PointToScreen(New Point(0, 0))
                ' PointToScreen gives the control's top-left in screen coordinates, and the
                ' form is placed so both centres coincide, with no clamping to the screen.
                ' Example: a control at (100, 200) sized 300x40 and a 200x100 form give a
                ' centre of (250, 220) and a form at (150, 170).
                Dim centerX As Integer = pt.X + (ctl.Width \ 2)
                pt.X = centerX - f.Width \ 2
                Dim centerY As Integer = pt.Y + ctl.Height \ 2
                pt.Y = centerY - f.Height \ 2
                f.DesktopBounds = New Rectangle(pt.X, pt.Y, f.Width, f.Height)
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred Centering a Form on a Control.", ex)
        Finally

        End Try

    End Sub

    Public Function StartProcess(ByVal fileName As String) As Boolean

        ' simpler way of making a shell call - no window style options 
        ' also will wait for the process to exit before exiting, but still returns true.

        Dim p As Process
        ' Blocks the calling thread until the started process exits. True is returned whenever
        ' no exception escapes.
        p = Process.Start(fileName)
        If p IsNot Nothing Then
            p.WaitForExit()
            p.Close()
        End If
        Return True

    End Function

    Public Function ProperCase(ByVal inString As String) As String

        ' Proper cases a string - Not using ToTitleCase because it's Sentence Case by default.
        ' ToTitleCase messes with "Exit and Save" and makes it "EXIT and SAVE".
        Dim hyphen As Boolean
        Dim NewLine As Boolean
        Dim CarriageReturn As Boolean
        Try
            Dim i As Integer
            Dim c As Char
            Dim sb As New StringBuilder

            For i = 0 To inString.Length - 1
                c = CChar(inString.Substring(i, 1))

                ' if the character isn't one we want, break from this.
                If c >= "a" AndAlso c <= "z" Then
                    ' Any ASCII lowercase letter makes the whole input come back unchanged, so
                    ' only strings without a-z, such as all-caps captions, are recased.
                    ' Example: "EXIT AND SAVE" becomes "Exit And Save". A Nothing input goes
                    ' to the error dialog and returns Nothing.
                    Return inString
                End If

                If i = 0 Then
                    If IsAlphaChar(c) Then
                        sb.Append(Char.ToUpper(c))
                    Else
                        sb.Append(c)
                    End If
                ElseIf c = " "c Then 'Handle spaces
                    hyphen = True
                    sb.Append(c)
                ElseIf c = Chr(13) Then 'Handle newlines
                    CarriageReturn = True
                    sb.Append(c)
                ElseIf c = Chr(10) Then 'Handle newlines
                    NewLine = True
                    sb.Append(c)
                ElseIf hyphen Or CarriageReturn Or NewLine Then 'Handle capatilization of the words stuff
                    If IsAlphaChar(c) Then
                        sb.Append(Char.ToUpper(c))
                        hyphen = False
                        CarriageReturn = False
                        NewLine = False
                    Else
                        sb.Append(c)
                    End If
                ElseIf IsAlphaChar(c) Then
                    sb.Append(Char.ToLower(c))
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred Proper Casing a sentence.", ex)
        Finally

        End Try

    End Function
    Public Function IsAlphaChar(ByVal inChar As Char) As Boolean
        ' True only when Asc gives 33 to 126; space and control characters fall through to the
        ' default False.
        If Asc(inChar) > 32 And Asc(inChar) < 127 Then Return True
    End Function

    Public Function GetLocalUserAppPath() As String
        Try
            Dim sLocalApp As String
            Dim nPos As Integer
            Dim nPos2 As Integer

            'strip last dir us the path to get the local user app path
            sLocalApp = Application.LocalUserAppDataPath
            nPos = sLocalApp.LastIndexOf("\")
            nPos2 = sLocalApp.LastIndexOf("\", (nPos - 1))
            ' LocalUserAppDataPath ends in company, product and version folders, and the last
            ' two are cut. Example: "...\Local\X\Y\Z" becomes "...\Local\X".
            Return sLocalApp.Substring(0, nPos2)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting local user path.", ex)
        End Try
    End Function

    Public Function IsValidIP(ByVal ipAddress As String) As Boolean
        Return Regex.IsMatch(ipAddress, "^(25[0-5]|2[0-4]\d|[0-1]?\d?\d)(\.(25[0-5]|2[0-4]\d|[0-1]?\d?\d)){3}$")
    End Function

    Public Function CheckInsertKey() As Boolean
        ' GetKeyState returns 0 only when Insert is neither toggled on nor held down. The
        ' state is as of the message this thread read last.
        Return (GetKeyState(VK_INSERT) = 0)
    End Function

    Public Function FixDate(ByVal inDate As String, ByVal dateType As String) As String

        ' Remove slashes and set to server format
        Try
            Dim sFixedDate As String
            If inDate.Length = 6 Then
                Select Case dateType
                    ' The output is always month/day/year inside # delimiters, whatever the
                    ' input order. Example: dtDMY "311224" gives "#12/31/24#". Any length
                    ' other than 6, or an unknown dateType, gives "Bad Date". A Nothing inDate
                    ' goes to the error dialog and returns Nothing.
                    Case "dtMDY" : sFixedDate = "#" & inDate.Substring(0, 2) & "/" & inDate.Substring(2, 2) & "/" & inDate.Substring(4, 2) & "#"
                    Case "dtDMY" : sFixedDate = "#" & inDate.Substring(2, 2) & "/" & inDate.Substring(0, 2) & "/" & inDate.Substring(4, 2) & "#"
                    Case "dtYMD" : sFixedDate = "#" & inDate.Substring(2, 2) & "/" & inDate.Substring(4, 2) & "/" & inDate.Substring(0, 2) & "#"
                    Case Else : Return "Bad Date"
                End Select
            Else
                Return "Bad Date"
            End If

            If IsDate(sFixedDate) Then
                Return sFixedDate
            Else
                Return "Bad Date"
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred fixing a date.", ex)
        Finally

        End Try

    End Function

    Public Function FixDateTime(ByVal datePart As String, ByVal timePart As String) As Date

        ' Converts data time from HostServer format MMDDYY HHMMSS 
        ' to Windows VB.NET format MM/DD/YY HH:MM:SS 

        Try
            Dim tmpStr As String
            tmpStr = datePart.Substring(0, 2) & "/" & _
                datePart.Substring(2, 2) & "/" & _
                datePart.Substring(4, 2) & " " & _
                timePart.Substring(0, 2) & ":" & _
                timePart.Substring(2, 2) & ":" & _
                timePart.Substring(4, 2)

            ' Date.Parse uses the current culture, so the MM/DD/YY string is read month first
            ' only in month-first cultures; the error text carries the culture name. Example:
            ' "123124" and "235959" give 12/31/2024 23:59:59 under en-US. Any failure shows
            ' the error and returns the default Date, 1/1/0001.
            Return Date.Parse(tmpStr)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred fixing the time. Current Culture: " & Thread.CurrentThread.CurrentCulture.DisplayName, ex)
        Finally

        End Try

    End Function

    Public Function ConvertDateTimeFromServer(ByVal serverDate As String, ByVal serverTime As String) As Date
        '  Converts the UTC format of AcctServer (YYYYMMDD and HHMMSS) to .NET Datetime

        Try
            Dim dd As String
            Dim hh As String
            Dim mm As String
            Dim mo As String
            Dim ss As String
            Dim yy As String

            ' Strings the current culture parses as dates take this branch. Anything else must
            ' be exactly YYYYMMDD and HHMMSS.
            If IsDate(serverDate) And IsDate(serverTime) Then
                mo = DatePart(DateInterval.Month, Convert.ToDateTime(serverDate))
                dd = DatePart(DateInterval.Day, Convert.ToDateTime(serverDate))
                yy = DatePart(DateInterval.Year, Convert.ToDateTime(serverDate))
                hh = DatePart(DateInterval.Hour, Convert.ToDateTime(serverTime))
                mm = DatePart(DateInterval.Minute, Convert.ToDateTime(serverTime))
                ss = DatePart(DateInterval.Second, Convert.ToDateTime(serverTime))

                Dim dt As New DateTime(yy, mo, dd, hh, mm, ss, Thread.CurrentThread.CurrentCulture.Calendar)

                ConvertDateTimeFromServer = dt

            Else
                ' shouldn't need to do the following code
                If serverDate.Length <> 8 Or serverTime.Length <> 6 Then Throw New System.Exception("Date or Time is wrong")

                yy = serverDate.Substring(0, 4)
                mo = serverDate.Substring(4, 2)
                dd = serverDate.Substring(6, 2)
                hh = serverTime.Substring(0, 2)
                mm = serverTime.Substring(2, 2)
                ss = serverTime.Substring(4, 2)

                ' The numbers are read in the current culture's calendar and no time zone
                ' conversion is done, so the result's Kind is Unspecified. Example: "20241231"
                ' and "235959" give 12/31/2024 23:59:59 in a Gregorian culture. Errors return
                ' the default Date.
                Dim dt As New DateTime(yy, mo, dd, hh, mm, ss, Thread.CurrentThread.CurrentCulture.Calendar)

                ConvertDateTimeFromServer = dt

            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred converting date and time from server. Current Culture: " & Thread.CurrentThread.CurrentCulture.DisplayName, ex)
        Finally

        End Try

    End Function


    Public Function ConvertDateFromServer(ByVal inDate As String) As String

        ' Reformat a date converting from an AcctServer format - YYYYMMDD to 
        ' MM-DD-YY format - used in table rows

        Try
            ' Reads fixed positions of YYYYMMDD: "20241231" gives "12-31-24". Input shorter
            ' than 8 characters goes to the error dialog and returns Nothing.
            Return inDate.Substring(4, 2) & "-" & inDate.Substring(6, 2) & "-" & inDate.Substring(2, 2)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred converting date from server. Current Culture: " & Thread.CurrentThread.CurrentCulture.DisplayName, ex)
        Finally

        End Try

    End Function

    Public Function ConvertDateToServer(ByVal inDate As Date) As String

        ' Reformat a date converting to AcctServer format - YYYYMMDD
        Try
            ' Create New Date Strings
            Dim tmpStr As String
            Dim tmpDay As Integer
            Dim tmpMonth As Integer
            Dim tmpYear As Integer

            tmpDay = inDate.Day : tmpMonth = inDate.Month : tmpYear = inDate.Year

            ' if day is less than ten add a leading zero
            Dim sDay, sMonth, sYear As String
            sDay = tmpDay : sMonth = tmpMonth : sYear = tmpYear
            ' Month and day are padded to two digits but the year is not, so only years 1000
            ' to 9999 yield eight characters. Example: 5 March 2024 gives "20240305".
            If sDay.Length = 1 Then sDay = sDay.PadLeft(2, "0")
            If sMonth.Length = 1 Then sMonth = sMonth.PadLeft(2, "0")

            ' create new date
            tmpStr = sYear & sMonth & sDay

            ' return the string in the specified date property
            Return tmpStr
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred converting date to server. Current Culture: " & Thread.CurrentThread.CurrentCulture.DisplayName, ex)
        Finally

        End Try

    End Function

    Public Function ConvertTimeToServer(ByVal inTime As String) As String

        ' Reformat a time VB.NET format of HH:MM:SS to server format - HHMMSS
        Dim Hour, Minutes, Seconds As String
        Try
            If inTime.IndexOf(":") = -1 Then
                Return Nothing
            End If
            ' DatePart parses inTime with the current culture and returns a 24-hour hour.
            ' Example: "9:05:07" gives "090507" and "2:30 PM" gives "143000". Input without a
            ' colon returns Nothing.
            Hour = DatePart("h", inTime)
            Minutes = DatePart("n", inTime)
            Seconds = DatePart("s", inTime)
            If Hour.Length = 1 Then Hour = Hour.PadLeft(2, "0")
            If Minutes.Length = 1 Then Minutes = Minutes.PadLeft(2, "0")
            If Seconds.Length = 1 Then Seconds = Seconds.PadLeft(2, "0")
            Return Hour & Minutes & Seconds
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred converting time to server.", ex)
        Finally

        End Try

    End Function

    Public Function VariancePercent(ByVal Num1 As Single, ByVal Num2 As Single) As Single

        ' calculates a percent using Num1 as the top and Num2 as the bottom
        Try
            If Num2 <> 0 Then
                ' This is a plain ratio, not a difference: 50 and 200 give 25. A zero Num2
                ' gives 0 instead of infinity.
                VariancePercent = (Num1 / Num2) * 100
            Else
                VariancePercent = 0
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred getting the variance percent.", ex)
        Finally

        End Try

    End Function

    Public Sub ClipboardSetText(ByVal text As String)
        ClipboardSetText(text, False)
    End Sub

    Public Sub ClipboardSetText(ByVal text As String, ByVal append As Boolean)

        ' this puts text onto the clipboard - used in failed edit checks
        Try
            If append Then
                ' With append, an empty clipboard contributes Nothing, so the result starts
                ' with a newline.
                text = ClipboardGetText() & Environment.NewLine & text
            End If

            ' SetDataObject without the copy flag keeps the text on the clipboard only while
            ' this application runs. The clipboard calls need an STA thread.
            Clipboard.SetDataObject(text)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in cUtils.ClipBoardSetText", ex)
        Finally

        End Try

    End Sub

    Public Function ClipboardGetText() As String

        ' OK so this might be TextBOX specific. I'm unclear
        Return CStr(Clipboard.GetDataObject().GetData(DataFormats.Text))

    End Function

    Public Function StripPathFromFileName(ByVal fileName As String) As String

        Try
            Dim pos As Integer = fileName.LastIndexOf("\")

            ' Because the test is pos > 0, a backslash at index 0 is not treated as a
            ' separator, and "\file.txt" comes back unchanged. Example: "C:\a\b.txt" gives
            ' "b.txt".
            If pos > 0 Then
                Return fileName.Substring(pos + 1)
            Else
                Return fileName
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred stripping path from filename", ex)
        Finally

        End Try

    End Function
    Public Function StripFileNameFromPath(ByVal FileName As String) As String

        ' Takes a Path including filename with extender and returns just the file name.
        ' accepts:	C:\amsnet\amsfiles.mdb
        ' returns:	amsfiles
        Try
            Dim iLastSlash, iLastDot, iLength As Integer

            'find the position of the last slash, last dot, and length between them
            iLastSlash = FileName.LastIndexOfAny({"\"c, "/"c})
            iLastDot = FileName.LastIndexOf(".")
            ' Example: "C:\amsnet\amsfiles.mdb" has its last slash at 9 and its last dot at
            ' 18, so 8 characters taken from index 10 give "amsfiles".
            iLength = iLastDot - iLastSlash - 1

            ' Deal with special cases ii. no slash/no period
            If iLastDot = -1 And iLastSlash = -1 Then
                Return FileName
            End If

            ' iii. there's a slash but no period after it in the path
            If iLastDot < iLastSlash Then
                Return FileName.Substring(iLastSlash + 1)
            End If

            Return FileName.Substring(iLastSlash + 1, iLength)

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in StripFileNameFromPath.", ex)
        Finally

        End Try

    End Function

    Public Function IsObjectValid(ByVal obj As Object) As Boolean

        ' Checks to see if the object is null or empty, and returns false if it is.
        Try
            ' obj.length is late-bound, so strings and arrays work. An object without a length
            ' member throws, goes to the error dialog and returns False.
            If Not obj Is Nothing AndAlso obj.length > 0 Then
                Return True
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred checking object validity.", ex)
        Finally

        End Try

    End Function

    Public Function SplitStringOnCRLF(ByVal pString As String) As String()

        'takes in a string and parses it on CRLF returning a collection of strings

        Try
            Dim arrLines() As String
            Dim intCtr As Integer

            ' Splits on LF only. Every tab+CR pair is then removed from lines that end with
            ' one, while a bare CR before LF stays on the line. One trailing empty element is
            ' dropped. Example: "a" & Tab & CR & LF & "b" & LF gives {"a", "b"}.
            arrLines = pString.Split(ControlChars.Lf)

            For intCtr = 0 To arrLines.Length - 1
                If arrLines(intCtr).EndsWith(vbTab & vbCr) Then
                    arrLines(intCtr) = arrLines(intCtr).Replace(vbTab & vbCr, vbNullString)
                End If
            Next
            If arrLines.Length > 1 And arrLines(arrLines.Length - 1) = "" Then
                ReDim Preserve arrLines(arrLines.Length - 2)
            End If
            Return arrLines
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred splitting string on CRLF.", ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns a cleaned string without a semicolon
    ''' </summary>
    ''' <param name="inString"></param>
    ''' <returns></returns>
    Public Shared Function CleanSqlStringAndRemoveSemicolon(ByVal inString As String) As String
        ' Semicolons are removed after cleaning because CleanSqlString allows them.
        Return CleanSqlString(inString).Replace(";", "")
    End Function

    Public Shared Function CleanSqlString(ByVal inString As String) As String

        'takes in a string and cleans it so it's safe for SQL
        Try
            Dim intCtr As Integer
            Dim sArrAllowedChars As String() = {" ", "~", "!", "@", "#", "$", "%", "^", "&", "*", _
                 "(", ")", "_", "+", "-", "=", "{", "}", _
                 "[", "]", "\", ":", ";", "<", ">", _
                ",", ".", "?", "/"}
            Dim arrInChars As Char()
            Dim strMod As New StringBuilder

            If inString Is Nothing OrElse inString.Length = 0 Then
                Return ""
            End If

            arrInChars = inString.ToCharArray()
            For intCtr = 0 To arrInChars.Length - 1
                ' A run of apostrophes collapses to one doubled pair, because only the last
                ' apostrophe of a run emits "''". Example: "O'Brien" becomes "O''Brien" and
                ' "a''b" stays "a''b". Any character that is not a letter, a digit or in the
                ' allowed list is dropped, including double quotes, tabs and line breaks.
                ' IsLetterOrDigit also passes non-ASCII letters and digits.
                If arrInChars(intCtr) = "'"c Then
                    If intCtr < arrInChars.Length - 1 Then
                        If arrInChars(intCtr + 1) <> "'"c Then
                            strMod.Append("''")
                        End If
                    Else
                        strMod.Append("''")
                    End If
                Else
                    If Char.IsLetterOrDigit(arrInChars(intCtr)) OrElse Array.IndexOf(sArrAllowedChars, arrInChars(intCtr).ToString()) > -1 Then
                        strMod.Append(arrInChars(intCtr))
                    End If
                End If
            Next

            Return strMod.ToString

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred fixing apostrophe.", ex)
        Finally

        End Try

    End Function

    Public Shared Function FixSQLQuotes(ByVal SQLStringToFix As String) As String

        ' doubles double quotes in a SQL string.

        Try
            Dim i, j As Integer
            If SQLStringToFix Is Nothing Then
                Return SQLStringToFix
            End If

            Do While j < SQLStringToFix.Length
                i = SQLStringToFix.IndexOf(""""c, j)
                If i > -1 Then
                    SQLStringToFix = SQLStringToFix.Insert(i, """")
                    j = i + 2
                Else
                    Exit Do
                End If
            Loop

            Return SQLStringToFix

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FixQuotes.", ex)
        Finally

        End Try

    End Function

    Public Shared Function FixAmpersand(ByVal source As String) As String

        ' doubles Ampersands in a string.

        Try
            Dim i As Integer
            Dim s As String = ""
            Dim ch As Char

            For i = 0 To source.Length - 1
                ch = CType(source.Substring(i, 1), Char)
                If ch = "&"c Then
                    If i < source.Length - 1 Then
                        If source.Substring(i + 1, 1) <> "&"c Then
                            s = s & "&&"
                        End If
                    Else
                        s = s & "&&"
                    End If
                Else
                    s = s & CStr(ch)
                End If
            Next
            Return s

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred fixing ampersand.", ex)
        Finally

        End Try

    End Function

    Public Function IsProcessRunning(ByVal ProcessName) As Boolean

        ' checks to see if the process is running.

        Try
            Dim ProcessList As Process()
            Dim i As Integer
            ProcessList = Process.GetProcesses()

            For i = 0 To ProcessList.Length - 1
                ' The upper-cased process name is compared with ProcessName as passed, so
                ' callers pass it in upper case without ".exe". Access-denied errors are only
                ' logged. With no match or an error the result is False. A process that ended
                ' after the list was taken has no name to read any more; it is passed over, so
                ' that the processes after it are still compared.
                Try
                    If ProcessList(i).ProcessName.ToUpper() = ProcessName Then
                        Return True
                    End If
                Catch exExited As InvalidOperationException
                End Try
            Next

        Catch ex As Exception
            If ex.Message Like "Access is denied*" Then
                GarreFenDlg.LogMessage("An error occurred checking for process running. " & ex.Message & vbCrLf & ex.StackTrace)
            Else
                GarreFenDlg.ShowError("An error occurred checking for process running.", ex)
            End If
        Finally

        End Try

    End Function

    Public Function GetStackTrace() As String

        ' Get a stack trace for an Error Objectt
        Try
            Dim trace As StackTrace
            Dim stackFrames As StackFrame
            Dim msg As String
            Dim lineNo, columnNo, i As Integer

            ' True requests file and line information, which exists only where symbol files
            ' are present; frames without it are listed by method name alone. Frame 0 is this
            ' method.
            trace = New StackTrace(True)

            For i = 0 To trace.FrameCount - 1
                stackFrames = trace.GetFrame(i)
                lineNo = stackFrames.GetFileLineNumber
                columnNo = stackFrames.GetFileColumnNumber
                If lineNo > 0 Then
                    ' msg starts as Nothing, and VB concatenation treats it as an empty
                    ' string.
                    msg += stackFrames.GetMethod.Name & " - Line: " & lineNo & " - Column: " & columnNo & vbCrLf
                Else
                    msg += stackFrames.GetMethod.Name & vbCrLf
                End If
            Next

            Return msg

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetStackTrace.", ex)
        Finally

        End Try

    End Function

    Public Shared Function ConvertNullsToString(ByVal StringWithNullChars As String) As String

        ' converts all nulls in StringWithNullChars to '@'

        Dim i As Integer
        Dim ch As String
        Dim NewString As String
        Dim Output As String

        Try

            For i = 0 To StringWithNullChars.Length - 1
                ch = StringWithNullChars.Substring(i, 1)
                ' Example: "a" & Chr(0) & "b" & FIELD_SEP & "c" & ROW_SEP becomes "a@b[c]". An
                ' empty input returns Nothing because Output is never assigned.
                If ch = vbNullChar OrElse ch = Chr(0) OrElse ch = Chr(255) Then
                    NewString = "@"
                ElseIf ch = FIELD_SEP Then
                    NewString = "["
                ElseIf ch = ROW_SEP Then
                    NewString = "]"
                Else
                    NewString = StringWithNullChars.Substring(i, 1)
                End If
                Output = Output & NewString
            Next

            Return Output

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in ConvertNullsToString.", ex)
        Finally

        End Try

    End Function

    Public Shared Function FindMenuItemOrdinal(ByVal MenuItemText As String, ByVal menu As ContextMenuStrip) As Integer

        ' finds the ordinal value of a menu item
        Try
            Dim i As Integer
            Dim itm As ToolStripItem

            ' The index counts every item, separators included, and the Text match is exact
            ' and case-sensitive. No match returns -1.
            For i = 0 To menu.Items.Count - 1
                itm = menu.Items.Item(i)
                If TypeOf itm Is ToolStripMenuItem Then
                    If itm.Text = MenuItemText Then
                        Return i
                    End If
                End If
            Next
            Return -1

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindMenuItemOrdinal.", ex)
        Finally

        End Try

    End Function

    Public Shared Function FindToolStripMenuItem(ByVal MenuItemText As String, ByVal Menu As ContextMenuStrip) As ToolStripMenuItem

        ' returns the MenuItem containing a specified caption, or Nothing if not found.
        Try
            Dim itm As ToolStripItem

            ' Stops at the first top-level item whose Text matches exactly; submenus are not
            ' searched. Returns Nothing when none matches.
            For Each itm In Menu.Items
                If TypeOf itm Is ToolStripMenuItem Then
                    If itm.Text = MenuItemText Then Return CType(itm, ToolStripMenuItem)
                End If
            Next

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindToolStripMenuItem.", ex)
        Finally

        End Try

    End Function

    Public Shared Function TableToArray(ByVal StrTable As String) As Array

        ' converts a table into a two-dimentional array.

        Dim Rows() As String
        Dim Cols() As String
        Dim arrOut As String(,)
        Dim i, j As Integer
        Dim n As Integer
        Dim HasRowSep As Boolean
        Dim HasColSep As Boolean
        Dim MaxCols As Integer

        Try

            ReDim arrOut(0, 0)

            If StrTable.Length < 2 Then Throw New Exception("Utils.TableToArray - Table is too short!")

            Dim ptr As Integer = StrTable.IndexOf(ROW_SEP)
            If ptr > -1 Then
                HasRowSep = True
            End If

            ptr = StrTable.IndexOf(FIELD_SEP)
            If ptr > -1 Then
                HasColSep = True
            End If

            If (Not HasRowSep) And (Not HasColSep) Then
                Throw New Exception("Utils.TableToArray - Table Rows not valid! Missing Field_Sep and/or Row_Sep.")
            End If

            If HasRowSep And HasColSep Then
                ' Each row ends with ROW_SEP and each field ends with FIELD_SEP, so the last
                ' character of the table and of every row is cut before splitting. Example:
                ' "a" FS "b" FS RS "c" FS RS gives a 2x2 array with (0,0)="a", (0,1)="b",
                ' (1,0)="c" and (1,1) Nothing.
                Rows = StrTable.Substring(0, StrTable.Length - 1).Split(ROW_SEP)
                ReDim arrOut(Rows.Length - 1, 0)

                For i = 0 To Rows.Length - 1
                    Cols = Rows(i).Substring(0, Rows(i).Length - 1).Split(FIELD_SEP)
                    If Cols.Length - 1 > MaxCols Then
                        MaxCols = Cols.Length - 1
                        ' ReDim Preserve may only change the last dimension. The row count is
                        ' fixed up front and columns grow as wider rows appear; shorter rows
                        ' leave Nothing in their extra cells.
                        ReDim Preserve arrOut(Rows.Length - 1, Cols.Length - 1)
                    End If

                    For j = 0 To Cols.Length - 1
                        arrOut(i, j) = Cols(j)
                    Next

                Next
            ElseIf HasColSep Then
                ' just one row..
                Cols = StrTable.Substring(0, StrTable.Length - 1).Split(FIELD_SEP)
                If Cols.Length - 1 > MaxCols Then
                    MaxCols = Cols.Length - 1
                    ReDim Preserve arrOut(0, Cols.Length - 1)
                End If

                For n = 0 To Cols.Length - 1
                    arrOut(0, n) = Cols(n)
                Next

            Else
                ' there are no cols.. so.. do we want a blank table or null output
                ' for some reason I'm feeling blank tables are good
            End If

            ' A table with ROW_SEP but no FIELD_SEP returns the 1x1 array holding Nothing.
            ' Input shorter than 2 characters goes to the error dialog and returns Nothing.
            Return arrOut

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in TableToArray.", ex)
        Finally

        End Try
    End Function

    Public Shared Sub RegisterCOM(ByVal FileToRegister As String)

        ' registers a COM object.

        Try
            ' Quotes are stripped from the path before it is wrapped. Shell waits for regsvr32
            ' to finish with its window hidden, /s suppresses its dialogs, and its exit code
            ' does not reach the caller.
            Shell("regsvr32 /s """ & Replace(FileToRegister, """", "") & """", AppWinStyle.Hide, True)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in RegisterCOM.", ex)
        Finally

        End Try

    End Sub

    Public Shared Sub UnRegisterCOM(ByVal FileToUnRegister As String)

        ' unregister a COM object

        Try
            Shell("regsvr32 /u /s """ & Replace(FileToUnRegister, """", "") & """", AppWinStyle.Hide, True)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in UnRegisterCOM.", ex)
        Finally

        End Try

    End Sub

    Public Shared Sub ShowGarreFen(ByVal ErrStr As String, ByVal ErrObj As Exception)

        ' centralized error handling
        Try
            GarreFenDlg.ShowError(ErrStr, ErrObj)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Show", ex)
        Finally

        End Try

    End Sub

    Public Shared Function GetClientWorkingArea() As Size

        ' Gets the Working area of the main client in pixels.
        Try
            If mMdiMainForm IsNot Nothing Then
                ' Called from each MDIChild Resize Event. See frmBase
                Return mMdiMainForm.Controls(mMdiMainForm.Controls.Count - 1).Size
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in GetClientWorkingArea.", ex)
        Finally

        End Try

    End Function

    Public Shared Function FindControlsParentForm(ByVal Ctl As Control) As Form

        ' returns the first Form found walking up the parent chain, or Nothing
        Try
            ' Returns the nearest Form, which for a control on an MDI child is the child
            ' itself. Returns Nothing when no ancestor is a Form.
            Do While Ctl IsNot Nothing
                If TypeOf Ctl Is Form Then
                    Return CType(Ctl, Form)
                End If
                Ctl = Ctl.Parent
            Loop
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindControlsParentForm.", ex)
        Finally

        End Try

    End Function
    Public Shared Event OnMenuFontIndexChange As OnMenuFontIndexChangeEventHandler
    Public Shared Event OnIconHeightChange As OnIconHeightChangeEventHandler
    Public Delegate Sub OnMenuFontIndexChangeEventHandler()
    Public Delegate Sub OnIconHeightChangeEventHandler()
    Private Shared mMenuFontIndex As Integer
    Private Shared mIconHeight As Integer
    Public Shared Property MenuFontIndex As Integer
        Get
            Return mMenuFontIndex
        End Get
        Set(value As Integer)
            mMenuFontIndex = value
            ' Raised on every assignment, even when the value is unchanged. Changing
            ' IconHeight does not clear the icon cache.
            RaiseEvent OnMenuFontIndexChange()
        End Set
    End Property
    Public Shared Property IconHeight As Integer
        Get
            Return mIconHeight
        End Get
        Set(value As Integer)
            mIconHeight = value
            RaiseEvent OnIconHeightChange()
        End Set
    End Property
    Private Shared ImgCache As New Dictionary(Of String, Image)
    Public Shared Function GetIcon(ByVal Name As String, Optional ByVal IconHeight As Integer = 0) As Image
        Try
            Dim img As Image
            Dim myBytes() As Byte
            Dim myStream As MemoryStream
            Dim mysvgdoc As SvgDocument
            Dim theHeight As Integer
            Dim key As String
            ' A height below 1 means the shared IconHeight. The cache key is the name plus the
            ' height, e.g. "Save^24", so each size is drawn once, and changing IconHeight
            ' leaves older sizes in the cache.
            If IconHeight < 1 Then
                theHeight = mIconHeight
            Else
                theHeight = IconHeight
            End If
            key = Name & "^" & theHeight.ToString
            If ImgCache.ContainsKey(key) Then
                ImgCache.TryGetValue(key, img)
                If img IsNot Nothing Then
                    ' Every caller gets the same Image instance, so a caller that disposes it
                    ' breaks the icon for everyone else.
                    Return img
                End If
            End If
            ' The resource must be raw SVG bytes. A missing resource returns Nothing without
            ' being cached, so it is looked up again on every call.
            myBytes = My.Resources.ResourceManager.GetObject(Name, My.Resources.Culture)
            If myBytes Is Nothing Then Return Nothing
            myStream = New MemoryStream(myBytes)
            mysvgdoc = SvgDocument.Open(Of SvgDocument)(myStream)
            ' Width and height both take theHeight, so every icon is drawn square.
            mysvgdoc.Width = CType(theHeight, Single)
            mysvgdoc.Height = CType(theHeight, Single)
            img = mysvgdoc.Draw
            ImgCache.Add(key, img)
            Return img
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred cUtils:GetIcon while trying to get icon " & Name & ".", ex)
            Return Nothing
        End Try
    End Function
    Public Shared Function FindAllControls(ByVal StartingControl As Control) As List(Of Control)
        Dim StartList As New List(Of Control)
        ' Depth-first, with each parent before its children. The starting control itself is
        ' not in the list.
        If StartingControl.HasChildren Then
            AddChildrenToList(StartingControl, StartList)
        End If
        Return StartList
    End Function
    Private Shared Sub AddChildrenToList(ByVal StartingControl As Control, ByVal List As List(Of Control))
        For Each ctl As Control In StartingControl.Controls
            List.Add(ctl)
            If ctl.HasChildren Then
                AddChildrenToList(ctl, List)
            End If
        Next
    End Sub
    Public Class FileStuff
        Public Function CreateFolder(targetFolder As String) As Boolean
            Try
                Dim dirInfo As New IO.DirectoryInfo(targetFolder)
                If Not dirInfo.Exists Then
                    ' An existing folder returns True without asking. Answering No, or an
                    ' error, returns the default False.
                    If XtraMessageBox.Show("Directory " & targetFolder & " does not exist. Do you want to create it?", "Create Directory?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Exit Function
                    End If
                    dirInfo.Create()
                    Return True
                Else
                    Return True
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred Creating a folder.", ex)
            Finally

            End Try
        End Function
    End Class
    Public Shared Function FindTopLevelParentForm(ByVal ctl As Control) As Control
        Try
            ' This walks to the root of the Parent chain, which need not be a Form. For a
            ' control on an MDI child, the chain runs through the MdiClient to the main form.
            ' A Nothing ctl goes to the error dialog and returns Nothing.
            While ctl.Parent IsNot Nothing
                ctl = ctl.Parent
            End While
            Return ctl
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in FindTopLevelForm.", ex)
        Finally

        End Try
    End Function
End Class

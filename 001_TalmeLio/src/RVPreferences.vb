' Holds report-viewer preferences (page scale, page continuity, margin display and a set of report
' colors) and stores them as a line-based key=value text file; the colors can also be saved on
' their own as a binary-serialized file that accepts only its own type on read. AMSRVPreferences
' owns one AMSReportColors instance, and its Clone deep-copies that instance. On reading, Version
' must appear before the page keys and ColorsVersion before the color keys, and WriteINIFile emits
' them in that order. AMSReportPage needs its formatter assigned before anything else; its setters
' forward straight to that formatter, and Draw temporarily shifts the viewport origin of a device
' context taken from a Graphics object while the formatter renders.
Option Strict On
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Field initializers hold the default colors, so a new instance is usable without any file. Custom
''' serialization stores each Color as an ARGB integer rather than as a Color object.
''' </summary>
<Serializable()> _
Public NotInheritable Class AMSReportColors
    Implements ICloneable, ISerializable

    ''' <summary>
    ''' Written by both the binary form and the INI form; nothing in this class checks it on read.
    ''' </summary>
    Private mintVersion As Integer = 1
    Private mclrLeftHeader As Color = Color.FromArgb(255, 200, 240, 255)
    Private mclrRightHeader As Color = Color.FromArgb(255, 234, 250, 255)
    Private mclrLine As Color = Color.FromArgb(255, 0, 98, 123)

    Public Sub New()
    End Sub

    Public Property Version() As Integer
        Get
            Return mintVersion
        End Get
        Set(ByVal Value As Integer)
            mintVersion = Value
        End Set
    End Property

    Public Property LeftHeader() As Color
        Get
            Return mclrLeftHeader
        End Get
        Set(ByVal Value As Color)
            mclrLeftHeader = Value
        End Set
    End Property

    Public Property RightHeader() As Color
        Get
            Return mclrRightHeader
        End Get
        Set(ByVal Value As Color)
            mclrRightHeader = Value
        End Set
    End Property

    Public Property Line() As Color
        Get
            Return mclrLine
        End Get
        Set(ByVal Value As Color)
            mclrLine = Value
        End Set
    End Property

    ''' <summary>
    ''' BinaryFormatter calls GetObjectData to build the stream. The Finally closes the file even if
    ''' serialization throws, and any exception still reaches the caller.
    ''' </summary>
    Public Sub Serialize(ByVal strFileName As String)
        Dim objFile As FileStream = Nothing

        Try
            objFile = New FileStream(strFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
            Dim objFormatter As New BinaryFormatter
            objFormatter.Serialize(objFile, Me)
        Finally
            If Not objFile Is Nothing Then objFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The file is read into a temporary instance whose fields are then copied into Me, so existing
    ''' references to this object see the loaded values. A missing file or a bad stream throws
    ''' before the copy, which leaves this instance unchanged.
    ''' </summary>
    Public Sub Deserialize(ByVal strFileName As String)
        Dim objFile As FileStream = Nothing

        Try
            objFile = New FileStream(strFileName, FileMode.Open, FileAccess.Read)
            Dim objFormatter As New BinaryFormatter
            ' GetObjectData stores only integers, so the stream's only class entry is
            ' AMSReportColors. That lets the binder reject every other type name with a
            ' SerializationException.
            objFormatter.Binder = New ReportColorsBinder
            Dim objFromFile As AMSReportColors = _
                CType(objFormatter.Deserialize(objFile), AMSReportColors)
            With Me
                .mintVersion = objFromFile.mintVersion
                .mclrLeftHeader = objFromFile.mclrLeftHeader
                .mclrRightHeader = objFromFile.mclrRightHeader
                .mclrLine = objFromFile.mclrLine
            End With
        Finally
            If Not objFile Is Nothing Then objFile.Close()
        End Try
    End Sub

    ' Only allows the colors type itself to be read back from a file.
    Private NotInheritable Class ReportColorsBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' assemblyName is ignored and only the full type name is compared, so a file written by a
        ''' different build of this assembly still binds.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(AMSReportColors).FullName Then
                Return GetType(AMSReportColors)
            End If
            Throw New SerializationException("Unexpected type in report colors file: " & typeName)
        End Function
    End Class

    ' Custom serialization stores the colors as ARGB integers.
    ' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        mintVersion = CType(info.GetValue("Version", GetType(Integer)), Integer)

        Dim intARGBValue As Integer = CType(info.GetValue("LeftHeader", GetType(Integer)), Integer)
        ' ToArgb and FromArgb round-trip the value: the default line color (255, 0, 98, 123) is
        ' stored as -16752005, negative because alpha 255 sets the high bit. A named color comes
        ' back as an unnamed one with the same components.
        mclrLeftHeader = Color.FromArgb(intARGBValue)
        intARGBValue = CType(info.GetValue("RightHeader", GetType(Integer)), Integer)
        mclrRightHeader = Color.FromArgb(intARGBValue)
        intARGBValue = CType(info.GetValue("Line", GetType(Integer)), Integer)
        mclrLine = Color.FromArgb(intARGBValue)
    End Sub

    ''' <summary>
    ''' Renaming any of these keys would stop files already written with the old names from loading
    ''' through the constructor above.
    ''' </summary>
    Public Sub GetObjectData(ByVal info As SerializationInfo, _
        ByVal context As StreamingContext) Implements ISerializable.GetObjectData

        info.AddValue("Version", mintVersion)

        Dim intARGBValue As Integer = mclrLeftHeader.ToArgb
        info.AddValue("LeftHeader", intARGBValue)
        intARGBValue = mclrRightHeader.ToArgb
        info.AddValue("RightHeader", intARGBValue)
        intARGBValue = mclrLine.ToArgb
        info.AddValue("Line", intARGBValue)
    End Sub

    ''' <summary>
    ''' Color is a structure, so copying the fields gives the clone colors that are independent of
    ''' the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim objClone As New AMSReportColors

        With objClone
            .mintVersion = Me.mintVersion
            .mclrLeftHeader = Me.mclrLeftHeader
            .mclrRightHeader = Me.mclrRightHeader
            .mclrLine = Me.mclrLine
        End With

        Return objClone
    End Function
End Class

''' <summary>
''' Encapsulates rendering into a specific area of a graphics context.
''' </summary>
Friend Class AMSReportPage
    ''' <summary>
    ''' The formatter holds all page state. This class keeps only the operation to run, which
    ''' defaults to rendering for display.
    ''' </summary>
    Private mReportFormatter As ReportFormatter
    Private mFormatterOperation As ReportFormatter.FormatOperation = _
        ReportFormatter.FormatOperation.FO_RENDER_TO_DISPLAY

    ' These set only properties are straight through to the report formatter's methods
    Public WriteOnly Property PageNumber() As Integer
        Set(ByVal value As Integer)
            mReportFormatter.SetCurrentReportPage(value)
        End Set
    End Property

    Public WriteOnly Property Width() As Integer
        Set(ByVal value As Integer)
            mReportFormatter.SetRenderBitmapWidth(value)
        End Set
    End Property

    Public WriteOnly Property Height() As Integer
        Set(ByVal value As Integer)
            mReportFormatter.SetRenderBitmapHeight(value)
        End Set
    End Property

    Public WriteOnly Property Margins() As Drawing.Printing.Margins
        Set(ByVal value As Drawing.Printing.Margins)
            mReportFormatter.SetMargins(value)
        End Set
    End Property

    ' Setup these two
    Public WriteOnly Property ReportFormatterObject() As ReportFormatter
        Set(ByVal value As ReportFormatter)
            ' Must be assigned before PageNumber, Width, Height, Margins or Draw, since each of
            ' them dereferences this field immediately.
            mReportFormatter = value
        End Set
    End Property

    Public WriteOnly Property FormatOperation() As ReportFormatter.FormatOperation
        Set(ByVal value As ReportFormatter.FormatOperation)
            mFormatterOperation = value
        End Set
    End Property

    Public Sub New()
    End Sub

    ' Draw the specified page.

    Public Sub Draw(ByVal g As Graphics, ByVal intXOffset As Integer, ByVal intYOffset As Integer)
        ' hdc stays IntPtr.Zero until GetHdc succeeds, which lets the Finally tell whether there
        ' is a DC to restore and release.
        Dim hdc As IntPtr
        Dim pt As New Win32GDI.POINT

        Try
            ' While the DC is held, the Graphics object cannot be used for other drawing until
            ' ReleaseHdc is called in the Finally.
            hdc = g.GetHdc()

            ' Set the viewport origin
            Win32GDI.SetViewportOrgEx(hdc, intXOffset, intYOffset, pt)

            With mReportFormatter
                ' Because the viewport origin was moved first, whatever the formatter draws at
                ' logical (0,0) lands at (intXOffset, intYOffset) on the device.
                .SetHDC(hdc.ToInt32)
                .ExecuteFormatOperation(mFormatterOperation)
                ' Status is checked only after the operation has run. A failure raises RVException
                ' with the formatter's message and code, and the Finally still restores the origin
                ' and releases the DC.
                If .GetProcessingStatus <> ReportFormatter.ProcessingStatus.PS_OK Then
                    Throw New RVException(.GetErrorMsg, .GetErrorCode, Me.GetType.Name & ".OpenReport")
                End If
            End With
        Finally
            ' reset origin
            If Not hdc.Equals(IntPtr.Zero) Then
                ' The origin is reset to (0,0) before the DC goes back to the Graphics object, so
                ' later GDI drawing on it is not shifted.
                Win32GDI.SetViewportOrgEx(hdc, 0, 0, pt)
                ' Release the device context.
                g.ReleaseHdc(hdc)
            End If
        End Try
    End Sub
End Class

''' <summary>
''' Defaults are fit-to-width, continuous pages, margins hidden and the default colors; ReadINIFile
''' overlays values from a file on top of them.
''' </summary>
Public Class AMSRVPreferences
    Implements ICloneable

    Private Const RV_PREFERENCES_VERSION As Integer = 1
    ''' <summary>
    ''' New instances start at the constant; a Version key read from a file replaces it.
    ''' </summary>
    Private mintRVPreferencesVersion As Integer = RV_PREFERENCES_VERSION
    Private mintPageScale As Viewer.PageScaleType = Viewer.PageScaleType.FitWidth
    Private mintPageContinuity As Viewer.PageContinuityType = Viewer.PageContinuityType.Continuous
    Private mblnShowMargins As Boolean = False
    ''' <summary>
    ''' Each preferences object creates its own colors. The AMSReportColors setter stores the
    ''' reference it is given, so that object is then shared with the caller.
    ''' </summary>
    Private mAMSReportColors As New AMSReportColors

    Public ReadOnly Property Version() As Integer
        ' The current version used to save preferences file.
        Get
            Return mintRVPreferencesVersion
        End Get
    End Property

    Public Property PageScale() As Viewer.PageScaleType
        ' The page scale level.
        Get
            Return mintPageScale
        End Get
        Set(ByVal Value As Viewer.PageScaleType)
            mintPageScale = Value
        End Set
    End Property

    Public Property PageContinuity() As Viewer.PageContinuityType
        ' The page continuity level.
        Get
            Return mintPageContinuity
        End Get
        Set(ByVal Value As Viewer.PageContinuityType)
            mintPageContinuity = Value
        End Set
    End Property

    Public Property ShowMargins() As Boolean
        ' Show margins flag.
        Get
            Return mblnShowMargins
        End Get
        Set(ByVal Value As Boolean)
            mblnShowMargins = Value
        End Set
    End Property

    Public Property AMSReportColors() As AMSReportColors
        Get
            Return mAMSReportColors
        End Get
        Set(ByVal Value As AMSReportColors)
            mAMSReportColors = Value
        End Set
    End Property

    ''' <summary>
    ''' Values are applied in place as each line is read, so keys missing from the file keep their
    ''' current values and unknown keys are ignored. Key matching is an exact, case-sensitive string
    ''' comparison.
    ''' </summary>
    Public Sub ReadINIFile(ByVal strFileName As String, _
        Optional ByVal blnIgnoreErrors As Boolean = True)

        Dim objReader As TextReader = Nothing
        Dim strInputLine As String = String.Empty
        Dim aryValues() As String
        Dim blnGotVersion As Boolean = False
        Dim blnGotColorsVersion As Boolean = False

        Try
            objReader = New StreamReader(strFileName)

            strInputLine = objReader.ReadLine

            While Not strInputLine Is Nothing
                aryValues = strInputLine.Split(CType("=", Char))

                ' "PageScale=2" splits into {"PageScale","2"} and is used. "A=B=C" gives three
                ' parts and is skipped. "Version=" has an empty value and is skipped, so it does
                ' not count as a version.
                If aryValues.Length = 2 Then
                    If Not aryValues(1).Equals(String.Empty) Then
                        Select Case aryValues(0)
                            Case "Version"
                                mintRVPreferencesVersion = Convert.ToInt32(aryValues(1))
                                blnGotVersion = True
                            Case "PageScale"
                                ' A page key seen before Version throws, which stops reading at
                                ' that line; values applied from earlier lines remain.
                                If Not blnGotVersion Then
                                    Throw New RVException( _
                                    "No version found in preferences INI file: " & strFileName, _
                                    -1, "AMSRVPreferences.ReadINIFile")
                                End If
                                ' The integer is cast to the enum without a range check, so any
                                ' number in the file is stored as is.
                                mintPageScale = CType(Convert.ToInt32(aryValues(1)), Viewer.PageScaleType)
                            Case "PageContinuity"
                                If Not blnGotVersion Then
                                    Throw New RVException( _
                                    "No version found in preferences INI file: " & strFileName, _
                                    -1, "AMSRVPreferences.ReadINIFile")
                                End If
                                mintPageContinuity = CType(Convert.ToInt32(aryValues(1)), Viewer.PageContinuityType)
                            Case "ShowMargins"
                                If Not blnGotVersion Then
                                    Throw New RVException( _
                                    "No version found in preferences INI file: " & strFileName, _
                                    -1, "AMSRVPreferences.ReadINIFile")
                                End If
                                ' Convert.ToBoolean accepts "True" or "False" in any case, which
                                ' matches what WriteINIFile writes for this flag.
                                mblnShowMargins = Convert.ToBoolean(aryValues(1))
                            ' ColorsVersion plays the same gating role for the three color keys
                            ' that Version plays for the page keys.
                            Case "ColorsVersion"
                                mAMSReportColors.Version = Convert.ToInt32(aryValues(1))
                                blnGotColorsVersion = True
                            Case "LeftHeader"
                                If Not blnGotColorsVersion Then
                                    Throw New RVException( _
                                    "No colors version found in preferences INI file: " & strFileName, _
                                    -1, "AMSRVPreferences.ReadINIFile")
                                End If
                                ' The value is the signed ARGB integer that WriteINIFile produced
                                ' with ToArgb, for example -16752005 for the default line color.
                                mAMSReportColors.LeftHeader = Color.FromArgb(Convert.ToInt32(aryValues(1)))
                            Case "RightHeader"
                                If Not blnGotColorsVersion Then
                                    Throw New RVException( _
                                    "No colors version found in preferences INI file: " & strFileName, _
                                    -1, "AMSRVPreferences.ReadINIFile")
                                End If
                                mAMSReportColors.RightHeader = Color.FromArgb(Convert.ToInt32(aryValues(1)))
                            Case "Line"
                                If Not blnGotColorsVersion Then
                                    Throw New RVException( _
                                    "No colors version found in preferences INI file: " & strFileName, _
                                    -1, "AMSRVPreferences.ReadINIFile")
                                End If
                                mAMSReportColors.Line = Color.FromArgb(Convert.ToInt32(aryValues(1)))
                        End Select
                    End If
                End If

                strInputLine = objReader.ReadLine
            End While
        Catch ex As Exception
            ' No exception is rethrown: a missing file, an unparsable number or a missing version
            ' all end reading quietly by default, or with a warning box when blnIgnoreErrors is
            ' False.
            If Not blnIgnoreErrors Then
                XtraMessageBox.Show(ex.Message, "Preferences File Read Error", _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End If
        Finally
            If Not (objReader Is Nothing) Then
                objReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keys are written in the order ReadINIFile requires, with Version before the page keys and
    ''' ColorsVersion before the colors. StreamWriter(path) replaces any existing file.
    ''' </summary>
    Public Sub WriteINIFile(ByVal strFileName As String)
        Dim objWriter As TextWriter = Nothing

        Try
            objWriter = New StreamWriter(strFileName)

            objWriter.Write("Version=")
            objWriter.WriteLine(mintRVPreferencesVersion)
            objWriter.Write("PageScale=")
            ' Enums are written as their underlying integers so that ReadINIFile's Convert.ToInt32
            ' and CType can restore them.
            objWriter.WriteLine(CType(mintPageScale, Integer))
            objWriter.Write("PageContinuity=")
            objWriter.WriteLine(CType(mintPageContinuity, Integer))
            objWriter.Write("ShowMargins=")
            ' WriteLine of a Boolean writes "True" or "False".
            objWriter.WriteLine(mblnShowMargins)
            With mAMSReportColors
                objWriter.Write("ColorsVersion=")
                objWriter.WriteLine(.Version)
                objWriter.Write("LeftHeader=")
                objWriter.WriteLine(.LeftHeader.ToArgb)
                objWriter.Write("RightHeader=")
                objWriter.WriteLine(.RightHeader.ToArgb)
                objWriter.Write("Line=")
                objWriter.WriteLine(.Line.ToArgb)
            End With
        Catch ex As Exception
            ' Failures only show a warning box and are not rethrown, so the caller cannot tell
            ' whether the file was written.
            XtraMessageBox.Show(ex.Message, "Preferences File Write Error", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        Finally
            If Not (objWriter Is Nothing) Then
                objWriter.Close()
            End If
        End Try
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim objClone As New AMSRVPreferences

        With objClone
            .mintRVPreferencesVersion = Me.mintRVPreferencesVersion
            .mintPageScale = Me.mintPageScale
            .mintPageContinuity = Me.mintPageContinuity
            .mblnShowMargins = Me.mblnShowMargins
            ' The colors are cloned rather than shared, so editing the copy's colors leaves this
            ' object's colors unchanged.
            .mAMSReportColors = CType(Me.mAMSReportColors.Clone, AMSReportColors)
        End With

        Return objClone
    End Function
End Class

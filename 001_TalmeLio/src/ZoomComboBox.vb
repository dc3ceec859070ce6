' A toolstrip combo box where the user picks or types a zoom percentage, listing presets from 800%
' down to 8.33%. GetZoomPercentageString strips the percent sign, and GetZoomPercentage parses the
' text and clamps it to the preset range. The value is checked on Enter, on selection and on
' validation: ZoomValid reports whether it parsed, and ZoomChanged fires only when it differs from
' the last value seen. ZoomIn and ZoomOut step to the neighbouring preset and write it back with
' SetZoomPercentage. That call sets mblnProgrammaticTextChange so OnSelectedIndexChanged ignores
' the change.
Option Strict On
Option Explicit On
Option Infer Off

Imports Draderex.Utils
Imports System.ComponentModel

Public Class ZoomComboBox
    Inherits ToolStripComboBox

    Public Event ZoomChanged()
    Public Event ZoomValid(ByVal blnValid As Boolean)

    ''' <summary>
    ''' Must stay in descending order: ZoomIn scans from the end, ZoomOut from the start, and
    ''' GetZoomPercentage takes the first and last entries as the maximum and minimum.
    ''' </summary>
    Private msngZoomValues() As Single = {800, 600, 400, 300, 200, 150, 125, _
                    100, 87.5, 75, 62.5, 50, 37.5, 25, 12.5, 8.33}

    ''' <summary>
    ''' True only while SetZoomPercentage writes the text, so that write is not treated as a user
    ''' choice.
    ''' </summary>
    Private mblnProgrammaticTextChange As Boolean = False

    ''' <summary>
    ''' The last value reported through ZoomChanged. It starts at 0, below every clamped value, so
    ''' the first valid value always raises the event.
    ''' </summary>
    Private msngCurrentScalePercentage As Single = 0
    ''' <summary>
    ''' Last non-empty text without its percent sign, returned when the box is empty or holds only
    ''' "%"; it starts as "-1", which GetZoomPercentage clamps to 8.33.
    ''' </summary>
    Private mZoomPercentSelected As String = CStr(-1)

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        Me.InitializeZoomChoices()

    End Sub

    Public ReadOnly Property ZoomPercentSelected As String
        Get
            Return mZoomPercentSelected
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                If mErrorProvider IsNot Nothing Then
                    'Dispose of the error provider to remove the warning icon.
                    mErrorProvider.Dispose()
                    mErrorProvider = Nothing
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error has occurred in ZoomComboBox.Dispose.", ex)
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub 'Dispose

    Friend WithEvents mErrorProvider As System.Windows.Forms.ErrorProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mErrorProvider = New System.Windows.Forms.ErrorProvider
    End Sub 'InitializeComponent

    Private Sub InitializeZoomChoices()

        Dim sngZoom As Single

        Dim items As ComboBox.ObjectCollection = Me.Items

        For Each sngZoom In msngZoomValues
            ' Single.ToString follows the current culture, so entries such as "87.5%" use its
            ' decimal separator.
            items.Add(sngZoom.ToString & "%")
        Next
        items = Nothing

    End Sub

    Public Function ZoomIn() As Single
        Try
            Dim sngScalePercentage As Single = GetZoomPercentage()
            Dim intIndex As Integer
            For intIndex = msngZoomValues.Length - 1 To 0 Step -1
                ' Banker's rounding applies to CInt. From 100: CInt(99.5)=100 is not above 100,
                ' but CInt(124.5)=124 is, so the result is 125. At 800 nothing matches, intIndex
                ' ends at -1, and -1 is returned with the text unchanged.
                If CInt(msngZoomValues(intIndex) - 0.5) > sngScalePercentage Then
                    Exit For
                End If
            Next
            If intIndex >= 0 Then
                SetZoomPercentage(msngZoomValues(intIndex))
                Return msngZoomValues(intIndex)
            End If
        Catch ex As Exception
        End Try
        Return -1
    End Function

    Public Function ZoomOut() As Single
        Try
            Dim sngScalePercentage As Single = GetZoomPercentage()
            Dim intIndex As Integer
            For intIndex = 0 To msngZoomValues.Length - 1
                ' From 100: CInt(100.5)=100 is not below 100, but CInt(88)=88 is, so the result is
                ' 87.5. At 8.33, CInt(8.83)=9 is not below it, intIndex ends at Length, and -1 is
                ' returned.
                If CInt(msngZoomValues(intIndex) + 0.5) < sngScalePercentage Then
                    Exit For
                End If
            Next
            If intIndex < msngZoomValues.Length Then
                SetZoomPercentage(msngZoomValues(intIndex))
                Return msngZoomValues(intIndex)
            End If
        Catch ex As Exception
        End Try
        Return -1
    End Function

    Public Function GetZoomPercentage() As Single
        Dim sngScalePercentage As Single = -1

        Try
            ' Out-of-range input is pulled to the nearest end, e.g. "1000" gives 800 and "5" gives
            ' 8.33.
            sngScalePercentage = Single.Parse(GetZoomPercentageString)

            If sngScalePercentage < msngZoomValues(msngZoomValues.Length - 1) Then
                sngScalePercentage = msngZoomValues(msngZoomValues.Length - 1)
            ElseIf sngScalePercentage > msngZoomValues(0) Then
                sngScalePercentage = msngZoomValues(0)
            End If
            Return sngScalePercentage
        Catch ex As Exception

            ' Selects the text so the user can retype it; parse errors and other exceptions, such
            ' as the percent-sign error, are rethrown.
            Me.Select(0, Me.Text.Length)

            ' Throw keeps the original stack trace, while Throw ex restarts it here; both reach
            ' the caller.
            If TypeOf ex Is FormatException Or TypeOf ex Is OverflowException Then
                Throw
            Else
                Throw ex
            End If

        End Try

    End Function

    Public Sub SetZoomPercentage(ByVal sngScalePercentage As Single)

        mblnProgrammaticTextChange = True

        With Me
            ' Convert.ToInt32 rounds, so only whole values compare equal: 125 shows "125%", 87.5
            ' shows "87.50%" and 8.33 shows "8.33%".
            If sngScalePercentage = System.Convert.ToInt32(sngScalePercentage) Then
                .Text = sngScalePercentage.ToString("F0") & "%"
            Else
                .Text = sngScalePercentage.ToString("F2") & "%"
            End If
            .Invalidate()
        End With

        mblnProgrammaticTextChange = False

    End Sub

    Private Function GetZoomPercentageString() As String
        ' Appending "" turns a Nothing Text into an empty string.
        Dim strText As String = Me.Text & ""
        Dim intLocation As Integer
        Dim strScaleValue As String

        intLocation = strText.IndexOf("%"c)
        ' "75%" and "75" both give "75", while "7%5" throws. An empty box or "%" alone leaves
        ' strScaleValue empty, so the remembered mZoomPercentSelected is returned.
        If intLocation >= 0 Then
            If intLocation = strText.Length - 1 Then
                strScaleValue = strText.Substring(0, strText.Length - 1)
                If strScaleValue.Length > 0 Then
                    mZoomPercentSelected = strScaleValue
                End If
            Else
                Throw New RVException("Percent sign must occur at end of integral value (e.g., 63%, 100%)", _
                            -1, "ZoomComboBox.GetZoomPercentageString")
            End If
        Else
            strScaleValue = Me.Text & ""
            If strScaleValue.Length > 0 Then
                mZoomPercentSelected = strScaleValue
            End If
        End If
        strText = Nothing

        If strScaleValue.Length > 0 Then
            Return strScaleValue
        Else
            Return mZoomPercentSelected
        End If

    End Function

    ''' <summary>
    ''' ZoomValid(False) is raised before rethrowing, so listeners learn of bad input even when the
    ''' caller swallows the exception.
    ''' </summary>
    Private Sub Validate()
        'raises ZoomValid if percentage is valid
        'this function can throw an exception if a value is not valid.
        Try
            Dim sngScalePercentage As Single = Me.GetZoomPercentage

            RaiseEvent ZoomValid(True)

        Catch ex As Exception
            RaiseEvent ZoomValid(False)
            Throw ex
        End Try
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        ' Only user selections are checked here; errors are swallowed because ZoomValid(False) has
        ' already reported them.
        If mblnProgrammaticTextChange = False Then
            Try
                Me.Validate()
                Me.CheckForAndHandleChange()
            Catch ex As Exception
                '(Exception that we catch and continue...)
            End Try
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.KeyCode.Equals(Keys.Enter) Then
            Try
                Me.Validate()
                Me.CheckForAndHandleChange()
            Catch ex As Exception
                '(Exception that we catch and continue...)
            End Try
        End If
    End Sub

    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)
        MyBase.OnValidated(e)
        Dim stSelectedText As String = Me.Text
        ' "150" becomes "150%". An empty box gives IndexOf -1, which equals Length - 1, so nothing
        ' is appended.
        If stSelectedText.IndexOf("%"c) <> stSelectedText.Length - 1 Then
            'This appends the percent sign if the length value is not properly formatted.
            Me.Text = Me.Text & "%"
        End If
        stSelectedText = Nothing
        Me.CheckForAndHandleChange()
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        MyBase.OnValidating(e)
        Try
            Me.Validate()
        Catch ex As Exception
            ' Cancelling keeps focus in the box while its text does not parse.
            e.Cancel = True
        End Try
    End Sub

    Private Sub CheckForAndHandleChange()

        Try
            Dim sngScalePercentage As Single = Me.GetZoomPercentage
            ' Compares the clamped value, so typing 1000 after 800 raises no event.
            If sngScalePercentage <> msngCurrentScalePercentage Then
                msngCurrentScalePercentage = sngScalePercentage
                RaiseEvent ZoomChanged()
            End If
        Catch ex As Exception
            '(Exception that we catch and continue...)
        End Try

    End Sub

End Class

' A date-picking form for the text box held in AssistorTextBox, which writes the chosen date back
' to that box as MMddyy text. OnLoad lays out the controls and records two form sizes, the initial
' size and an enlarged one. OnActivated seeds the calendar from the box's current text. Calendar
' clicks, the OK button and the shortcut keys all go through ProcessSelectedDate, which sets the
' box's text, may raise its auto-enter and auto-tab events, and hides the form. The form is hidden
' rather than closed, so VisibleChanged restores the initial size each time it reappears.
Imports Draderex.Utils

Partial Public Class Calendar
    Inherits AssistorTextBoxForm


    ''' <summary>
    ''' The button's caption doubles as the toggle state tested in mbtnNumMonths_Click, so these
    ''' strings must match the caption exactly.
    ''' </summary>
    Const strShow12Months As String = "Show 12 Months"
    Const strShow2Months As String = "Show 2 Months"

    ''' <summary>
    ''' Stays zero until OnLoad runs. VisibleChanged tests its Height for that reason, and OnResize
    ''' uses it as the minimum size.
    ''' </summary>
    Private mInitialSize As Size
    ''' <summary>
    ''' Adds two calendar widths and one calendar height. For example, a 300x170 form with a 200x160
    ''' calendar gives 700x330.
    ''' </summary>
    Private m12MonthSize As Size

    Private mFixedDate As String

    Property FixedDate() As String
        Get
            Return mFixedDate
        End Get
        Set(ByVal Value As String)
            Try
                ' An empty value falls back to today's date.
                If Value = String.Empty Then
                    mFixedDate = Format(cUtils.GetDateTime, "MMddyy")
                Else
                    mFixedDate = Format(Value, "MMddyy")
                End If
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in SoltaVel:Calendar:FixedDate", ex)
            End Try
        End Set
    End Property
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Try
            Owner = ParentForm

            With MonthCalendar1
                .Left = 0
                .Top = 0
            End With

            ' Runs first because the form width below is derived from mbtnOK.Left. Setting Width
            ' and Height then fires OnResize, which positions the controls again, while
            ' mInitialSize is still zero so no clamping happens.
            PositionControls()
            Dim NonClientWidth, NonClientHeight As Integer

            ' Border and title-bar size, e.g. Width 316 with client width 300 gives 16.
            NonClientWidth = Me.Width - Me.ClientRectangle.Width
            NonClientHeight = Me.Height - Me.ClientRectangle.Height
            Me.Width = mbtnOK.Left + mbtnOK.Width + 10 + NonClientWidth
            Me.Height = MonthCalendar1.Height + NonClientHeight + 2

            mInitialSize.Width = Me.Width
            mInitialSize.Height = Me.Height
            m12MonthSize.Width = Me.Width + (MonthCalendar1.Width * 2)
            m12MonthSize.Height = Me.Height + MonthCalendar1.Height

            mbtnNumMonths.Text = strShow12Months

            ' Lists the keys handled in Calendar_KeyPress; the "*" key is handled there but not
            ' listed.
            lbShortCutHints.Text = "Date Shortcuts:" & vbCrLf & "T = Today's Date" & vbCrLf & "Y = Beginning of Year" & vbCrLf & "R = End of Year" & vbCrLf & "M = First Day of Month" & vbCrLf & "H = Last Day of Month" & vbCrLf & "P = Last Day; Prior Month" & vbCrLf & "D = Yesterday"

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Calendar:OnLoad", ex)
        End Try
    End Sub

    Private Sub Calendar_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Skips the call made before OnLoad has recorded a size.
        If (Visible AndAlso mInitialSize.Height > 0) Then
            If Me.Size <> mInitialSize Then Me.Size = mInitialSize
            mbtnNumMonths.Text = strShow12Months
        End If
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        MyBase.OnActivated(e)
        Try
            Dim strFormattedDate As String

            With MonthCalendar1
                'aims to fix the case where the mask '_M:D:Y' causes
                'an invalid cast exception in the next 'If IsDate' statement
                If IsDate(AssistorTextBox.Text) Then
                    strFormattedDate = AssistorTextBox.Text

                Else
                    ' Turns raw MMddyy input into MM-dd-yy so that IsDate can parse it.
                    strFormattedDate = FormatDate(AssistorTextBox.Text)
                End If

                ' Dates at or below the calendar's MinDate, and unparsable text, fall back to
                ' today.
                If IsDate(strFormattedDate) AndAlso CDate(strFormattedDate) > .MinDate Then
                    .SetDate(CDate(strFormattedDate))
                Else
                    .SetDate(cUtils.GetDateTime)
                End If
            End With

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Calendar:OnActivated", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Input shorter than six characters yields today as MM-dd-yy. Otherwise only the first six
    ''' characters are used, e.g. "031524" becomes "03-15-24". If that is not a valid date, the
    ''' input is returned unchanged, and an exception returns an empty string.
    ''' </summary>
    Function FormatDate(ByVal strDate As String) As String
        Dim strMonth, strDay, strYear As String
        Try
            If strDate.Length < 6 Then
                FormatDate = Format(cUtils.GetDateTime, "MM-dd-yy")
            Else
                strMonth = strDate.Substring(0, 2)
                strDay = strDate.Substring(2, 2)
                strYear = strDate.Substring(4, 2)
                If IsDate(strMonth & "-" & strDay & "-" & strYear) Then
                    FormatDate = strMonth & "-" & strDay & "-" & strYear
                Else
                    FormatDate = strDate
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Calendar:FormatDate", ex)
            FormatDate = String.Empty
        End Try
        Return FormatDate
    End Function

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        'ensure we don't size smaller than the minimum size
        If Me.Width < mInitialSize.Width Then Me.Width = mInitialSize.Width
        If Me.Height < mInitialSize.Height Then Me.Height = mInitialSize.Height

        PositionControls()
    End Sub

    Private Sub PositionControls()
        ' Guards against running before mbtnOK exists.
        If mbtnOK Is Nothing Then Exit Sub
        With mbtnOK
            ' Keeps a 5-pixel right margin. The other controls copy this Left so they form one
            ' column, and the calendar fills the space to its left.
            .Left = Me.ClientRectangle.Width - .Width - 5
        End With

        mbtnCancel.Left = mbtnOK.Left
        mbtnNumMonths.Left = mbtnOK.Left
        lbShortCutHints.Left = mbtnOK.Left


        ' For example, with client width 400 and a 75-wide button, OK sits at 320 and the calendar
        ' is 315 wide.
        MonthCalendar1.Width = mbtnOK.Left - 5 - MonthCalendar1.Left
        MonthCalendar1.Height = Me.ClientRectangle.Height

    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        ' DateSelected and OK both take the start of the selection range.
        ProcessSelectedDate(Format(MonthCalendar1.SelectionRange.Start, "MMddyy"))
    End Sub

    Private Sub mbtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnOK.Click
        ProcessSelectedDate(Format(MonthCalendar1.SelectionRange.Start, "MMddyy"))
    End Sub

    Private Sub mbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnCancel.Click
        Me.Hide()
    End Sub

    'this handles assigning dates based on keypresses
    Private Sub Calendar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim ts As TimeSpan
        Dim dtOneDayPrior As DateTime
        Dim strKeyPressed As String
        ' Upper-cased so lower-case keys work too.
        strKeyPressed = e.KeyChar.ToString.ToUpper

        Select Case strKeyPressed
            Case "T" 'today
                ProcessSelectedDate(cUtils.GetDateTime.ToString("MMddyy"))
            Case "Y" 'first day of the year
                ' Takes the last two digits of a four-digit year, e.g. 2024 gives "24".
                ProcessSelectedDate("0101" & cUtils.GetDateTime.Year.ToString.Substring(2, 2))
            Case "R" 'last day of the year
                ProcessSelectedDate("1231" & cUtils.GetDateTime.Year.ToString.Substring(2, 2))
            Case "M" 'first day of this month
                ' The "0#" format pads the month, e.g. 3 becomes "03".
                ProcessSelectedDate(Format(cUtils.GetDateTime.Month, "0#") & "01" & cUtils.GetDateTime.Year.ToString.Substring(2, 2))
            Case "H" 'last day of the month
                ' Needs no padding because DaysInMonth is always 28 to 31.
                ProcessSelectedDate(Format(cUtils.GetDateTime.Month, "0#") & DateTime.DaysInMonth(cUtils.GetDateTime.Year, cUtils.GetDateTime.Month) & cUtils.GetDateTime.Year.ToString.Substring(2, 2))
            Case "P" 'last day of the prior month
                ' Holds the date one month back; DateAdd clamps the day (March 31 becomes
                ' February's last day), and only its month and year are used.
                dtOneDayPrior = DateAdd(DateInterval.Month, -1, cUtils.GetDateTime)
                ProcessSelectedDate(Format(dtOneDayPrior.Month, "0#") & DateTime.DaysInMonth(dtOneDayPrior.Year, dtOneDayPrior.Month) & dtOneDayPrior.Year.ToString.Substring(2, 2))
            Case "D"   'one day prior
                ts = New TimeSpan(1, 0, 0, 0)
                ProcessSelectedDate(Format(cUtils.GetDateTime.Subtract(ts), "MMddyy"))
            Case "*" 'if user presses asterisk
                ' Passes the literal text "*TODAY" instead of an MMddyy value.
                ProcessSelectedDate("*TODAY") 'enter current date
        End Select

    End Sub

    Private Sub ProcessSelectedDate(ByVal SelectedDate As String)
        Try
            Dim txtAssistorText As draderexDateBox

            ' A box that is not an draderexDateBox throws here, and the error is shown below.
            txtAssistorText = CType(AssistorTextBox, draderexDateBox)
            ' The text is set before the events are raised, so their handlers see the new date.
            txtAssistorText.Text = SelectedDate
            If txtAssistorText.draderexAutoEnterField Then
                txtAssistorText.AutoEnterRaiseEvent()
            End If

            If draderexTextBox.mTextBoxOptions.blnAutoTab Then
                txtAssistorText.AutoTabRaiseEvent()
            End If

            ' Hides rather than closes so the same instance and its recorded sizes are reused.
            Me.Hide()

        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in SoltaVel:Calendar:ProcessSelectedDate", ex)
        End Try
    End Sub

    Private Sub mbtnNumMonths_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbtnNumMonths.Click
        If (mbtnNumMonths.Text = strShow12Months) Then
            mbtnNumMonths.Text = strShow2Months
            Me.Size = m12MonthSize
            ' The enlarged form may now extend past the screen edge.
            EnsureAllOfFormIsVisible()
        Else
            mbtnNumMonths.Text = strShow12Months
            ' Shrinks to MinimumSize, not to mInitialSize.
            Me.Size = Me.MinimumSize
        End If
    End Sub


    Private Sub EnsureAllOfFormIsVisible()
        ' The screen is chosen by the form's top-left corner.
        Dim formScreen As Screen = Screen.FromPoint(Me.Location)

        'helpful for multi-monitor systems
        If Me.Bottom <= formScreen.Bounds.Bottom AndAlso Me.Right <= formScreen.Bounds.Right Then Exit Sub

        Dim ptNewForm As New Point
        ' Shifts left by the overflow, e.g. a right edge of 2000 on a screen ending at 1920 moves
        ' the form 80 pixels left.
        ptNewForm.X = If(Me.Right > formScreen.Bounds.Right, Me.Left - (Me.Right - formScreen.Bounds.Right), Me.Left)
        ptNewForm.Y = If(Me.Bottom > formScreen.Bounds.Bottom, Me.Top - (Me.Bottom - formScreen.Bounds.Bottom), Me.Top)

        Me.Location = ptNewForm
    End Sub
End Class

' A select-wizard text box that tracks typing with a dirty flag and validates its text through a
' SelectWizardControl. It can also move text beyond its length limit into a linked second box, and
' it takes over the plain Enter key. Typing sets IsDirty, and ValidateWithWizardControl clears it.
' That method creates the wizard control on first use if AllocateAssistorTextBoxControl has not
' already done so. When lookup data was found and the check fails, it marks this box and the
' linked Sel1 and Sel2 boxes with an error. The status colours are shared by every instance.
Imports Draderex.Utils

Public Class amsSelectWizardTextBox
    Inherits AssistorTextBox

    'Could not put this within the amsLookup function without an overloads
    'error.  I moved this here so that I could pass the view data source to the lookup
    'window.  The problem was caused by massive optimizations made by the compiler.
    Private mModLookupDataFound As Boolean
    ''' <summary>
    ''' Gates the check in ValidateWithWizardControl: while False, validation passes without asking
    ''' the wizard control.
    ''' </summary>
    Public Property ModLookupDataFound() As Boolean
        Get
            ModLookupDataFound = mModLookupDataFound
        End Get
        Set(ByVal Value As Boolean)
            mModLookupDataFound = Value
        End Set
    End Property

    Private mDonotValidate As Boolean
    Public Property DoNotValidate() As Boolean
        Get
            DoNotValidate = mDonotValidate
        End Get
        Set(ByVal Value As Boolean)
            mDonotValidate = Value
        End Set
    End Property

    Public Enum ShowLookup
        SelectWizard
        SelectFields
        SelectValues
    End Enum

    Private mShowWhichLookup As ShowLookup
    Public Property ShowWhichLookup() As ShowLookup
        Get
            ShowWhichLookup = mShowWhichLookup
        End Get
        Set(ByVal Value As ShowLookup)
            mShowWhichLookup = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so setting it through any instance changes it for all of them.
    ''' </summary>
    Private Shared mStatusBackColor As Color
    Public Shared Property StatusBackColor() As Color
        Get
            StatusBackColor = amsSelectWizardTextBox.mStatusBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            amsSelectWizardTextBox.mStatusBackColor = Value
        End Set
    End Property

    Private Shared mStatusForeColor As Color
    Public Shared Property StatusForeColor() As Color
        Get
            StatusForeColor = amsSelectWizardTextBox.mStatusForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            amsSelectWizardTextBox.mStatusForeColor = Value
        End Set
    End Property

    ' sel1 - sel2 for AMS4.8; high - low for AMS5/AMS6
    Private mSel1 As draderexTextBox
    ''' <summary>
    ''' Sel1 and Sel2 may be Nothing. Both get the error flag when validation fails, and only Sel2
    ''' receives the overflow text in BreakTextAtAmsMaxLength.
    ''' </summary>
    Public Property Sel1() As draderexTextBox
        Get
            Sel1 = mSel1
        End Get
        Set(ByVal Value As draderexTextBox)
            mSel1 = Value
        End Set
    End Property
    Private mSel2 As draderexTextBox
    Public Property Sel2() As draderexTextBox
        Get
            Sel2 = mSel2
        End Get
        Set(ByVal Value As draderexTextBox)
            mSel2 = Value
        End Set
    End Property

    Private mOriginalAmsMaxLength As Integer
    Public Property OriginalAmsMaxLength() As Integer
        Get
            OriginalAmsMaxLength = mOriginalAmsMaxLength
        End Get
        Set(ByVal Value As Integer)
            mOriginalAmsMaxLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Set on each key press that reaches OnKeyPress and cleared when validation starts. Assigning
    ''' Text from code does not set it.
    ''' </summary>
    Private mIsDirty As Boolean
    Public Property IsDirty() As Boolean
        Get
            IsDirty = mIsDirty
        End Get
        Set(ByVal Value As Boolean)
            mIsDirty = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled either by AllocateAssistorTextBoxControl or lazily by ValidateWithWizardControl. It
    ''' is reset to Nothing when database setup fails, so a later call tries again.
    ''' </summary>
    Private mSelectWizardCtl As SelectWizardControl
    Public ReadOnly Property SelectWizardCtl() As SelectWizardControl
        Get
            SelectWizardCtl = Me.mSelectWizardCtl
        End Get
    End Property

    Protected Overloads Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
    End Sub

    ''' <summary>
    ''' The base call runs first, so KeyPress handlers see the event before the box is marked dirty.
    ''' </summary>
    Protected Overloads Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        Me.mIsDirty = True
    End Sub
    Public Overrides Property Multiline() As Boolean
        Get
            Return MyBase.Multiline
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Multiline = Value
        End Set
    End Property

    Private mStatementNo As String
    Public Property StatementNo() As String
        Get
            StatementNo = mStatementNo
        End Get
        Set(ByVal Value As String)
            mStatementNo = Value
        End Set
    End Property
    Private mViewFieldNo As String
    Public Property ViewFieldNo() As String
        Get
            ViewFieldNo = mViewFieldNo
        End Get
        Set(ByVal Value As String)
            mViewFieldNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns True when there is nothing to check, when database setup fails, or when
    ''' ValidateSelectField accepts this box. Returns False when the check fails, and also after an
    ''' error is shown, since a Boolean function that reaches its end returns False.
    ''' </summary>
    Public Function ValidateWithWizardControl() As Boolean

        Try
            Me.mIsDirty = False
            If Me.mSelectWizardCtl Is Nothing Then
                Me.mSelectWizardCtl = New SelectWizardControl()
                Me.mSelectWizardCtl.AssistorTextBox = Me
                ' Needs the box to sit two levels below a container whose Tag names the module. A
                ' missing parent throws, and the error is shown.
                Me.mSelectWizardCtl.ModuleName = Me.Parent.Parent.Tag
                '*  Date changed: 6/22/06
                '*  Reason: Should still return true
                '*  Request #: 
                '*  Description of change: CommandRIM014, field 9
                '***********************
                If (Not Me.mSelectWizardCtl.InitializeDBs()) Then
                    ' The half-set-up control is dropped, and True is returned so a database
                    ' failure does not block the user.
                    Me.mSelectWizardCtl = Nothing
                    Return True
                End If
            End If
            '*  Date changed:   6/30/06
            '*  Reason: Was ValidateFieldSelection.  This should be SelectField
            '*  Request #:
            '*  Description of change:
            '***********************
            If Me.ModLookupDataFound = True Then
                If Not Me.mSelectWizardCtl.ValidateSelectField(Me) Then
                    Me.draderexHasError = True
                    ' An existing message is kept, and the default hint is used only when none is
                    ' set.
                    If Me.garreFenString.Length = 0 Then
                        Me.garreFenString = "Use the Select Wizard (F12) for help in choosing fields and values."
                    End If
                    If Not Me.Sel1 Is Nothing Then
                        Me.Sel1.draderexHasError = True
                    End If
                    If Not Me.Sel2 Is Nothing Then
                        Me.Sel2.draderexHasError = True
                    End If
                    Return False
                End If
                Return True
            End If
            Return True
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ValidateWithWizardControl.", ex)
        Finally
        End Try


    End Function

    Protected Overrides Function AllocateAssistorTextBoxForm() As AssistorTextBoxForm
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the new control in the same field that validation uses, so both share one instance
    ''' and any earlier one is replaced.
    ''' </summary>
    Protected Overrides Function AllocateAssistorTextBoxControl() As AssistorTextBoxControl
        Me.mSelectWizardCtl = New SelectWizardControl()
        Return Me.mSelectWizardCtl
    End Function

    ''' <summary>
    ''' Example with draderexLength 10 and Sel2.draderexLength 10: "alpha beta gamma" has its last
    ''' space at or before index 10 at index 10 itself. The tail "gamma" (5 characters) fits, so
    ''' Sel2 gets "gamma" and this box keeps "alpha beta".
    ''' </summary>
    Public Sub BreakTextAtAmsMaxLength()
        Dim spaceIndex As Integer, commaIndex As Integer
        Dim Sel2 As draderexTextBox

        Try
            Me.Text = Me.Text.Trim
            ' Line breaks become spaces after trimming, so the length test and the split points
            ' work on a single line.
            Me.Text = Me.Text.Replace(vbCrLf, " ")

            If Me.Text.Length > Me.draderexLength Then
                If Not Me.Sel2 Is Nothing Then
                    Sel2 = Me.Sel2
                    ' The outer length test keeps draderexLength inside the text, so the backward
                    ' searches start at a valid index.
                    spaceIndex = Me.Text.LastIndexOf(" ", draderexLength)
                    commaIndex = Me.Text.LastIndexOf(",", draderexLength)
                    ' With neither a space nor a comma up to there, the text is not split.
                    If spaceIndex > -1 AndAlso Me.Text.Substring(spaceIndex + 1).Length <= Sel2.draderexLength Then
                        Sel2.Text = Me.Text.Substring(spaceIndex + 1)
                        Me.Text = Me.Text.Substring(0, spaceIndex)
                    ElseIf (commaIndex > -1 AndAlso Me.Text.Substring(commaIndex + 1).Length <= Sel2.draderexLength) Then
                        Sel2.Text = Me.Text.Substring(commaIndex + 1)
                        Me.Text = Me.Text.Substring(0, commaIndex)
                    End If
                Else
                    ' With no Sel2, everything past draderexLength is cut off and lost.
                    Me.Text = Me.Text.Substring(0, draderexLength)
                End If
            End If
        Catch ex As Exception
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in BreakTextAtAmsMaxLength.", ex)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Handles only WM_KEYDOWN (&amp;H100), where WParam holds the virtual key code. Plain Enter
    ''' calls AutoEnterRaiseEvent and returns True, so the key goes no further. Shift+Enter and
    ''' every other key are passed to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim EnterKey As Integer

        Try
            ' Code does not belong here. For AMS 4.8 behavior, when Enter key is pressed but value
            ' has not yet been validated, the text is ignored (the row is left as is
            ' with no update). Shift/Enter is passed on to the base class.
            If msg.Msg = &H100 Then
                EnterKey = msg.WParam.ToInt32()

                Select Case EnterKey
                    Case Keys.Enter
                        ' Exact equality, so Enter pressed with Shift together with another
                        ' modifier is handled as plain Enter.
                        If Control.ModifierKeys = Keys.Shift Then
                            Return MyBase.ProcessCmdKey(msg, keyData)
                        Else
                            Me.AutoEnterRaiseEvent()
                            Return True
                        End If
                    Case Else
                        Return MyBase.ProcessCmdKey(msg, keyData)
                End Select

            Else
                Return MyBase.ProcessCmdKey(msg, keyData)
            End If

        Catch ex As Exception
            ' After the error is shown, the function returns False, so the key is reported as not
            ' processed.
            Draderex.Utils.GarreFenDlg.ShowError("An error occurred in ProcessCmdKey.", ex)
        Finally
        End Try


    End Function
End Class

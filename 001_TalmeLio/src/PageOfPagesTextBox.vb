' Shows the current position as "N of M" and lets the user type a page number to jump to.
' ProcessKeyMessage catches Enter and Escape as character messages. Enter parses and range-checks
' the typed number and raises PageNumberChanged if it is valid. After either key the text is
' redrawn from the stored fields and EnterOrEscapeKeyPress is raised. Setting PageNumber or
' TotalNumberOfPages does not change the text until UpdatePageOfPagesText runs.
Option Strict On
Option Explicit On 

Imports Draderex.Utils
Imports DevExpress.XtraEditors

Friend Class PageOfPagesTextBox

    Public Delegate Sub PageNumberChangedEventHandler(ByVal sender As Object, ByVal e As PageOfPagesEventArgs)
    Public Delegate Sub EnterOrEscapeKeyPressEventHandler(ByVal sender As Object, ByVal key As Keys)

    Public Event PageNumberChanged As PageNumberChangedEventHandler
    Public Event EnterOrEscapeKeyPress As EnterOrEscapeKeyPressEventHandler

    Private mintPageNumber As Integer
    Private mintTotalNumberOfPages As Integer
    Private mblnIgnoreCharMsg As Boolean

    Public Class PageOfPagesEventArgs
        Inherits System.EventArgs

        Public Sub New(ByVal intPageNumber As Integer)
            MyBase.New()
            mintPageNumber = intPageNumber
        End Sub

        Private mintPageNumber As Integer

        Public Property PageNumber() As Integer
            Get
                Return mintPageNumber
            End Get
            Set(ByVal intPageNumber As Integer)
                mintPageNumber = intPageNumber
            End Set
        End Property

    End Class

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        mblnIgnoreCharMsg = False
        mintPageNumber = 0
        mintTotalNumberOfPages = 0
        AcceptsReturn = False
    End Sub

    ' Hide the Text property of the base class,
    ' since we define the text of this control ourselves.
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public Property PageNumber() As Integer
        Get
            Return mintPageNumber
        End Get
        Set(ByVal Value As Integer)
            mintPageNumber = Value
        End Set
    End Property

    Public Property TotalNumberOfPages() As Integer
        Get
            Return mintTotalNumberOfPages
        End Get
        Set(ByVal Value As Integer)
            mintTotalNumberOfPages = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the text from the stored fields only, so any unconfirmed typing is discarded;
    ''' Invalidate followed by Update repaints at once.
    ''' </summary>
    Public Sub UpdatePageOfPagesText()
        MyBase.Text = System.Convert.ToString(mintPageNumber) & " of " & _
                      System.Convert.ToString(mintTotalNumberOfPages)
        Me.Invalidate()
        Me.Update()
    End Sub

    Private Sub DisplayPageNumberError()
        XtraMessageBox.Show("Invalid page number.", "Page Number Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Focus()
    End Sub

    Private Sub OnEnterKey()
        Dim blnInError As Boolean = False
        Dim intPageNumber As Integer
        Dim astrSplitText() As String

        Try

            ' The user should be able to type a page number like "12 of 22".
            ' We scan until we see a space or the end of the string
            ' and try to parse out the number before the end or space.
            astrSplitText = MyBase.Text.Split(New Char() {" "c})
            ' Only the first space-separated token counts: "12 of 22" gives 12, while "abc" or an
            ' empty box makes Convert throw, which is treated as an error.
            intPageNumber = System.Convert.ToInt32(astrSplitText(0))

            ' Check for valid range.  If valid, raise event.
            ' If not, display error and reset.
            If intPageNumber >= 1 And intPageNumber <= mintTotalNumberOfPages Then
                ' Raised before mintPageNumber is updated, so a handler reading PageNumber still
                ' sees the old page.
                RaiseEvent PageNumberChanged(Me, New PageOfPagesEventArgs(intPageNumber))
                mintPageNumber = intPageNumber
            Else
                blnInError = True
            End If
        Catch excError As System.Exception
            blnInError = True
        End Try

        If blnInError Then
            DisplayPageNumberError()
        End If

        ' Runs on success and on error alike, so the box shows a well-formed "N of M" after every
        ' Enter.
        UpdatePageOfPagesText()

        RaiseEvent EnterOrEscapeKeyPress(Me, Keys.Enter)
    End Sub

    Private Sub OnEscapeKey()

        UpdatePageOfPagesText()
        RaiseEvent EnterOrEscapeKeyPress(Me, Keys.Escape)
    End Sub

    Protected Overrides Function ProcessKeyMessage(ByRef mSG As System.Windows.Forms.Message) As Boolean
        Dim blnEventHandled As Boolean = False
        Dim enumKey As Keys

        Try

            ' &H102 is WM_CHAR; its WParam holds the character code, and the codes for Enter and
            ' Escape equal Keys.Return and Keys.Escape.
            If mSG.Msg = &H102 Then
                enumKey = CType(mSG.WParam.ToInt32, Keys)

                If enumKey = Keys.Return Then
                    OnEnterKey()
                    blnEventHandled = True

                ElseIf enumKey = Keys.Escape Then
                    OnEscapeKey()
                    blnEventHandled = True

                End If
            End If

            If blnEventHandled Then
                Return True

            ElseIf MyBase.Parent Is Nothing Then
                Return MyBase.ProcessKeyEventArgs(mSG)

            ElseIf MyBase.ProcessKeyMessage(mSG) = True Then
                Return True

            Else
                Return MyBase.ProcessKeyEventArgs(mSG)
            End If

        Catch exc As Exception
            GarreFenDlg.ShowError("An error occurred in PageOfPagesTextBox.ProcessKeyMessage.", exc)
        End Try

    End Function

End Class

' Abstract base for a module object that carries its name, menu option, port number and MDI parent
' form, plus two public keyed collections of screens and save fields. Derived classes override
' SelectForm to give the form for a screen name. Dispose follows the usual disposable pattern: the
' public Dispose runs the cleanup with disposing True and suppresses finalization.
Imports System.Windows.Forms
Imports Draderex.Utils

Public MustInherit Class clsModBase

    Implements IDisposable
    Private mModName As String
    Private mMenuOption As String
    Private mPortNumber As Integer
    Private mFormsMdiParent As Form
    Public mScreens As New Screens
    Public mSaveFields As New SaveFields
    Private disposed As Boolean

    Public Sub InitMod(ByVal traceEnabled As Boolean)
    End Sub

    ''' <summary>
    ''' The base returns Nothing, so callers must handle a null form unless a derived class
    ''' overrides this.
    ''' </summary>
    Public Overridable Function SelectForm(ByVal screenName As String) As Form
        Return Nothing
    End Function

    Public Property ModName() As String
        Set(ByVal value As String)
            mModName = value
        End Set
        Get
            Return mModName
        End Get
    End Property

    Public Property MenuOption() As String
        Set(ByVal value As String)
            mMenuOption = value
        End Set
        Get
            Return mMenuOption
        End Get
    End Property

    Public Property PortNumber() As Integer
        Set(ByVal value As Integer)
            mPortNumber = value
        End Set
        Get
            Return mPortNumber
        End Get
    End Property

    Public Property FormsMdiParent() As Form
        Set(ByVal value As Form)
            mFormsMdiParent = value
        End Set
        Get
            Return mFormsMdiParent
        End Get
    End Property

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Collections are released and the disposed flag is set only when disposing is True, so a
    ''' False call leaves later calls free to run; any exception is shown in a message box rather
    ''' than rethrown.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposed Then Return
        Try
            If disposing Then
                ' Only the fields are set to Nothing and the collections are not cleared, so
                ' anyone else holding the same Screens or SaveFields still sees its entries.
                If Not mScreens Is Nothing Then mScreens = Nothing
                If Not mSaveFields Is Nothing Then mSaveFields = Nothing
                disposed = True
            End If ' disposing
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show("An error occurred in clsModBase:Dispose. Please save a copy of this error message and notify DRADEREX." & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, "DRADEREX Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class

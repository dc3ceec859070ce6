' Stand-in for a server screen DLL (outside code: the server downloads CUSTINQ_100.DLL into the
' client's folder): the form file CUSTINQ, a clsModBase the client creates as CUSTINQ.clsMain. It
' names its screen CUSTSCRN (drawn on the form CUSTFORM) and builds that form when asked.
Imports IMainInterface

Public Class clsMain
    Inherits clsModBase

    Public Const ScreenName As String = "CUSTSCRN"
    Public Const FormName As String = "CUSTFORM"

    Public Sub New()
        MyBase.New()
        ' The client looks screens up by their upper-case names; the parent form draws them.
        mScreens.Create(ScreenName, FormName)
    End Sub

    ''' <summary>The form for a parent form name, or Nothing for a name this file does not hold.</summary>
    Public Overrides Function SelectForm(ByVal screenName As String) As Form
        If String.Equals(screenName, FormName, StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(screenName, clsMain.ScreenName, StringComparison.OrdinalIgnoreCase) Then
            Return New CustomerForm()
        End If
        Return Nothing
    End Function

End Class

' Records the parent form name for each screen name through clsScreen objects held in a collection
' keyed by ScreenName. Create builds and adds a record, and the indexer, Add and Remove wrap each
' dictionary call so any error is shown through GarreFenDlg.ShowError. On error the caller gets
' Nothing or an unchanged collection instead of an exception.
Imports Draderex.Utils

Public Class clsScreen
    Private mScreenName As String
    Private mParentFormName As String

    Public Property ScreenName() As String
        Get
            Return mScreenName
        End Get
        Set(ByVal value As String)
            mScreenName = value
        End Set
    End Property

    Public Property ParentFormName() As String
        Get
            Return mParentFormName
        End Get
        Set(ByVal value As String)
            mParentFormName = value
        End Set
    End Property

End Class

Public Class Screens
    Inherits System.Collections.DictionaryBase

    ''' <summary>
    ''' Unlike the SaveFields indexer, errors are caught here: a missing key returns Nothing
    ''' quietly, while a Nothing key shows an error and then returns Nothing.
    ''' </summary>
    Default Public Property Item(ByVal key As String) As clsScreen
        Get
            Try
                Return CType(Dictionary.Item(key), clsScreen)
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in iMainInterface.clsScreen.Item Get", ex)
            End Try
            Return Nothing
        End Get
        Set(ByVal Value As clsScreen)
            Try
                Dictionary.Item(key) = Value
            Catch ex As Exception
                GarreFenDlg.ShowError("An error occurred in iMainInterface.clsScreen.Item Set", ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' As in SaveFields.Create, a duplicate screen name is reported by Add, yet the new object is
    ''' still returned even though it is not stored.
    ''' </summary>
    Public Function Create(ByVal screenName As String, ByVal parentName As String) As clsScreen
        Dim ascreen As New clsScreen
        Try
            ascreen.ScreenName = screenName
            ascreen.ParentFormName = parentName
            Add(ascreen)
            Return ascreen
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in iMainInterface.clsScreen.Create", ex)
        End Try
        Return Nothing
    End Function

    Public Sub Add(ByVal pScreen As clsScreen)
        Try
            Dictionary.Add(pScreen.ScreenName, pScreen)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in iMainInterface.clsScreen.Add", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the screen name itself rather than a record, unlike SaveFields.Remove.
    ''' </summary>
    Public Sub Remove(ByVal pScreenName As String)
        Try
            Dictionary.Remove(pScreenName)
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in iMainInterface.clsScreen.Remove", ex)
        End Try
    End Sub
End Class

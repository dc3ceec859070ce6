' Stand-in for the Internet Explorer COM interop (SHDocVw, outside code): a plain browser object that keeps
' what it was told (Visible, the URL navigated to) and shows nothing.
Namespace SHDocVw
    Public Class InternetExplorerClass
        Private mLocationURL As String = ""

        Public Property Visible As Boolean

        Public ReadOnly Property LocationURL As String
            Get
                Return mLocationURL
            End Get
        End Property

        Public Sub Navigate(URL As String, Optional ByRef Flags As Object = Nothing, Optional ByRef TargetFrameName As Object = Nothing,
                            Optional ByRef PostData As Object = Nothing, Optional ByRef Headers As Object = Nothing)
            mLocationURL = URL
        End Sub
    End Class
End Namespace

Imports C1.Win.C1Command

Public Class outPage
    Inherits C1OutPage

    'Added Page Guid to enable quick Connection Search Active Connection
    Private mOutPageGuid As String
    ''' <summary>
    ''' Nothing until set; any string, even empty or one another page already uses, is kept as
    ''' given.
    ''' </summary>
    Public Property OutPageGuid() As String
        Get
            Return mOutPageGuid
        End Get
        Set(ByVal value As String)
            mOutPageGuid = value
        End Set
    End Property
End Class

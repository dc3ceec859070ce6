''' <summary>
''' Network identity of a computer. LocalComputer describes the one this program runs on.
''' </summary>
Public Class NetworkInformation

    Private ReadOnly mDomainName As String

    Private Sub New(ByVal domainName As String)
        mDomainName = domainName
    End Sub

    ''' <summary>
    ''' The computer this program runs on, read anew on each call.
    ''' </summary>
    Public Shared ReadOnly Property LocalComputer() As NetworkInformation
        Get
            Return New NetworkInformation(Environment.UserDomainName)
        End Get
    End Property

    ''' <summary>
    ''' The Windows (NetBIOS) domain the computer's signed-on user belongs to, e.g. "AMSSOFTWARE";
    ''' on a computer outside a domain, the computer's own name.
    ''' </summary>
    Public ReadOnly Property DomainName() As String
        Get
            Return mDomainName
        End Get
    End Property

End Class

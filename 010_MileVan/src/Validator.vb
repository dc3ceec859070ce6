Imports System.Net

''' <summary>
''' Holds a value to check. Subclasses throw from Validate, and ValueIsValid turns any exception
''' into False.
''' </summary>
Friend MustInherit Class Validator
    Protected mObject As Object

    Public Sub New(ByVal o As Object)
        MyBase.New()

        mObject = o
    End Sub

    Public Property Value() As Object
        Get
            Return mObject
        End Get
        Set(ByVal input As Object)
            mObject = input
        End Set
    End Property

    ''' <summary>
    ''' Any exception at all, not only a validation failure, counts as invalid.
    ''' </summary>
    Public Function ValueIsValid() As Boolean
        Try
            Validate()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Throw an exception if the value is not valid.
    Public MustOverride Sub Validate()
End Class

Friend Class IPAddressValidator
    Inherits Validator

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Sub New(ByVal strIPAddress As String)
        MyBase.New(strIPAddress)
    End Sub

    ' Throw an exception if the value is not valid.
    Public Overrides Sub Validate()
        Try
            ' Nothing or a non-String value fails. IPAddress.Parse accepts both IPv4 and IPv6, and
            ' short forms such as "1" parse as 0.0.0.1.
            If TypeOf mObject Is String Then
                Dim ipa As IPAddress = IPAddress.Parse(CType(mObject, String))
            Else
                Throw New MileVan.IPAddressException( _
                    "IPAddressValidator.Validate")
            End If
        Catch ipae As MileVan.IPAddressException
            Throw ipae
        Catch ex As Exception
            Throw New MileVan.IPAddressException( _
                "IPAddressValidator.Validate", ex)
        End Try
    End Sub
End Class

Friend Class PortValidator
    Inherits Validator

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Sub New(ByVal intPort As Integer)
        MyBase.New(intPort)
    End Sub

    Public Sub New(ByVal strPort As String)
        MyBase.New(strPort)
    End Sub

    ' Throw an exception if the value is not valid.
    Public Overrides Sub Validate()
        Dim port As Integer
        Try
            ' An empty string is rejected. CInt throws on non-numeric text and rounds decimal
            ' text, so "80.6" passes as 81.
            If TypeOf mObject Is String Then
                Dim str As String = CType(mObject, String)
                If str = String.Empty Then
                    Throw New MileVan.PortException("PortValidator.Validate")
                End If
                port = CInt(str)
            ElseIf TypeOf mObject Is Integer Then
                port = CType(mObject, Integer)
            End If
            ' From the docs of System.Net.Sockets
            ' As a client, it is appropriate to select a free port from 1024 to 5000.
            ' As a server, you should set specific ports above 5000 for your service,
            '  to avoid interfering with other network services. Avoid using port 49152
            '  and above; these are private ports that are set aside for dynamic or
            '  private assignment.
            If port < 0 Or port > UShort.MaxValue Then
                Throw New MileVan.PortException("PortValidator.Validate")
            End If
        Catch DRADEREXPe As MileVan.PortException
            Throw DRADEREXPe
        Catch ex As Exception
            Throw New MileVan.PortException("PortValidator.Validate", ex)
        End Try
    End Sub
End Class

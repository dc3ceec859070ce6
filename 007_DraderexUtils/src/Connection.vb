' Holds one saved connection's settings on top of the Login credentials and turns them into an
' argument string. ValidateConnection checks that the credentials needed to connect are present,
' defaulting the port as it goes, and GetConnectionArgs formats those same credentials. Both
' methods report errors through GarreFenDlg.ShowError instead of throwing.
' ConnectionFailedErrorShown is Shared, so one flag serves every instance in the process.
Option Explicit On

Public Class Connection : Inherits Login : Implements ICloneable
    Private Shared mConnectionFailedErrorShown As Boolean
    Public Shared Property ConnectionFailedErrorShown() As Boolean
        Get
            Return mConnectionFailedErrorShown
        End Get
        Set(ByVal value As Boolean)
            mConnectionFailedErrorShown = value
        End Set
    End Property
    Private mConnectionName As String
    Public Property ConnectionName() As String
        Get
            Return mConnectionName
        End Get
        Set(ByVal value As String)
            mConnectionName = value
        End Set
    End Property
    Private mConnectionFileName As String
    Public Property ConnectionFileName() As String
        Get
            Return mConnectionFileName
        End Get
        Set(ByVal value As String)
            mConnectionFileName = value
        End Set
    End Property
    Private mConnectionType As ConnectionTypes
    Public Property ConnectionType() As ConnectionTypes
        Get
            Return mConnectionType
        End Get
        Set(ByVal value As ConnectionTypes)
            mConnectionType = value
        End Set
    End Property
    Private mNumberToDial As String
    Public Property NumberToDial() As String
        Get
            Return mNumberToDial
        End Get
        Set(ByVal value As String)
            mNumberToDial = value
        End Set
    End Property

    Private mConnected As Boolean
    Public Property Connected() As Boolean
        Get
            Return mConnected
        End Get
        Set(ByVal value As Boolean)
            mConnected = value
        End Set
    End Property

    Private mInboxPath As String
    Public Property InboxPath() As String
        Get
            Return mInboxPath
        End Get
        Set(ByVal value As String)
            mInboxPath = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True; when False, the argument string ends with an extra NPP= entry that has no
    ''' value.
    ''' </summary>
    Private mPromptForPassword As Boolean = True
    Public Property PromptForPassword() As Boolean
        Get
            Return mPromptForPassword
        End Get
        Set(ByVal value As Boolean)
            mPromptForPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Its enum name, Client unless changed, is written as the ConnectionType argument.
    ''' </summary>
    Private mConnectionTypeOriginal As ConnectionTypes = ConnectionTypes.Client
    Public Property ConnectionTypeOriginal() As ConnectionTypes
        Get
            Return mConnectionTypeOriginal
        End Get
        Set(ByVal value As ConnectionTypes)
            mConnectionTypeOriginal = value
        End Set
    End Property

    ''' <summary>
    ''' Joins key=value pairs with a quote, space, quote sequence, so there is no quote before
    ''' Company= and none after the final value. After reporting any error, such as from a Nothing
    ''' IPAddress, it returns String.Empty.
    ''' </summary>
    Public Function GetConnectionArgs() As String
        Try
            Dim Pw As String = ""
            ' A non-empty NewPassword takes precedence over Password.
            Pw = If(NewPassword IsNot Nothing AndAlso NewPassword.Length > 0, NewPassword, Password)
            If Not mPromptForPassword Then
                Return "Company=" & Company & """ ""User=" & UserID & """ ""PW=" & Pw & """ ""IP=" & IPAddress.ToString() & """ ""PORT=" & Port.ToString & """ ""StartedFromClient=Y"" ""ConnectionType=" & System.Enum.GetName(GetType(ConnectionTypes), mConnectionTypeOriginal) & """ ""NPP="
            Else
                Return "Company=" & Company & """ ""User=" & UserID & """ ""PW=" & Pw & """ ""IP=" & IPAddress.ToString() & """ ""PORT=" & Port.ToString & """ ""StartedFromClient=Y"" ""ConnectionType=" & System.Enum.GetName(GetType(ConnectionTypes), mConnectionTypeOriginal)
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Connection.GetConnectionArgs", ex)
        Finally
        End Try
        Return String.Empty
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Shallow copy: reference-type fields such as IPAddress are shared by the copy and the
        ' original.
        Return MemberwiseClone()
    End Function

    Public Function ValidateConnection() As Boolean
        Try
            ' A zero Port is replaced with DefaultPort before any check, so the change remains
            ' even when validation fails.
            If Port = 0 Then Port = DefaultPort
            If PasswordExpired Then Return False
            ' True only when Company, UserID and Password are all non-empty and IPAddress is set;
            ' NewPassword plays no part here.
            If Company IsNot Nothing AndAlso Company.Length > 0 Then
                If UserID IsNot Nothing AndAlso UserID.Length > 0 Then
                    If Password IsNot Nothing AndAlso Password.Length > 0 Then
                        If IPAddress IsNot Nothing Then Return True
                    End If
                End If
            End If
        Catch ex As Exception
            GarreFenDlg.ShowError("An error occurred in Utils.Connection.ValidateConnection", ex)
        Finally
        End Try
        Return False
    End Function

    Public Enum ConnectionTypes
        DraderexCNF
        Dialup
        VPN
        CommandLine
        Client
    End Enum

End Class

' Holds the credentials and connection settings for a login as a serializable, must-inherit data
' object: user and company details, server address and ports, and direct database accounts. Every
' property is a plain get/set over a private field except UserID and Company, which cut input to
' eight characters. String fields start as "" rather than Nothing, and ServerVersion and
' ServerDataPort carry defaults, so a new instance can be read without null checks on those.
Imports System.Net

''' <summary>
''' Serializable includes every private field, the password fields among them, when an instance is
''' serialized.
''' </summary>
<Serializable()> _
Public MustInherit Class Login

  Private mUserID As String = ""
  Private mPassword As String = ""
  Private mNewPassword As String = ""
  ''' <summary>
  ''' With no initializer, a new login starts with PasswordExpired set to False.
  ''' </summary>
  Private mPasswordExpired As Boolean
  Private mPasswordRules As String = ""
  Private mCompany As String = ""
  Private mCompanyPassword As String = ""

  'used by server
  Private mIPAddress As IPAddress
  Private mServerName As String = ""
  ''' <summary>
  ''' Port and DefaultPort start at 0 until set, and nothing in this class copies one into the
  ''' other.
  ''' </summary>
  Private mPort As Int32
  Private mDefaultPort As Int32
  Private mMacAddress As String = ""

  'used to login into Pervasive directly
  Private mDBUserName As String = ""
  Private mDBPassword As String = ""
  Private mDBPGMSUserName As String = ""
  Private mDBPGMSPassword As String = ""

  ''' <summary>
  ''' ServerVersion starts as "V1" and the data port as 1583 unless a caller sets them.
  ''' </summary>
  Private mServerVersion As String = "V1"
  Private mServerDataPort As Int32 = 1583 'bkwd compatible default value

  Public Property UserID() As String
    Get
      Return mUserID
    End Get
    Set(ByVal Value As String)
      ' Longer values keep their first eight characters, so "ABCDEFGHIJ" becomes "ABCDEFGH"; a
      ' Nothing value throws here because Length is read first.
      If Value.Length > 8 Then
        mUserID = Value.Substring(0, 8)
      Else
        mUserID = Value
      End If

    End Set
  End Property

  Public Property Password() As String
    Get
      Return mPassword
    End Get
    Set(ByVal Value As String)
      mPassword = Value
    End Set
  End Property

  Public Property NewPassword() As String
    Get
      Return mNewPassword
    End Get
    Set(ByVal Value As String)
      mNewPassword = Value
    End Set
  End Property

  Public Property PasswordExpired() As Boolean
    Get
      Return mPasswordExpired
    End Get
    Set(ByVal Value As Boolean)
      mPasswordExpired = Value
    End Set
  End Property

  Public Property PasswordRules() As String
    Get
      Return mPasswordRules
    End Get
    Set(ByVal Value As String)
      mPasswordRules = Value
    End Set
  End Property

  Public Property Company() As String
    Get
      Return mCompany
    End Get
    Set(ByVal Value As String)
      ' Company applies the same eight-character cut as UserID.
      If Value.Length > 8 Then
        mCompany = Value.Substring(0, 8)
      Else
        mCompany = Value
      End If

    End Set
  End Property

  Public Property CompanyPassword() As String
    Get
      Return mCompanyPassword
    End Get
    Set(ByVal Value As String)
      mCompanyPassword = Value
    End Set
  End Property

  ''' <summary>
  ''' May return Nothing, since mIPAddress has no initializer.
  ''' </summary>
  Public Property IPAddress() As IPAddress
    Get
      Return mIPAddress
    End Get
    Set(ByVal Value As IPAddress)
      mIPAddress = Value
    End Set
  End Property

  Public Property ServerName() As String
    Get
      Return mServerName
    End Get
    Set(ByVal Value As String)
      mServerName = Value
    End Set
  End Property

  Public Property Port() As Integer
    Get
      Return mPort
    End Get
    Set(ByVal Value As Integer)
      mPort = Value
    End Set
  End Property

  Public Property DefaultPort() As Integer
    Get
      Return mDefaultPort
    End Get
    Set(ByVal Value As Integer)
      mDefaultPort = Value
    End Set
  End Property

  Public Property MacAddress() As String
    Get
      Return mMacAddress
    End Get
    Set(ByVal Value As String)
      mMacAddress = Value
    End Set
  End Property

  Public Property DBUserName() As String
    Get
      Return mDBUserName
    End Get
    Set(ByVal Value As String)
      mDBUserName = Value
    End Set
  End Property

  Public Property DBPassword() As String
    Get
      Return mDBPassword
    End Get
    Set(ByVal Value As String)
      mDBPassword = Value
    End Set
  End Property

  Public Property DBPGMSUserName() As String
    Get
      Return mDBPGMSUserName
    End Get
    Set(ByVal Value As String)
      mDBPGMSUserName = Value
    End Set
  End Property

  Public Property DBPGMSPassword() As String
    Get
      Return mDBPGMSPassword
    End Get
    Set(ByVal Value As String)
      mDBPGMSPassword = Value
    End Set
  End Property

  Public Property ServerVersion() As String
    Get
      Return mServerVersion
    End Get
    Set(ByVal Value As String)
      mServerVersion = Value
    End Set
  End Property

  Public Property ServerDataPort() As Int32
    Get
      Return mServerDataPort
    End Get
    Set(ByVal Value As Int32)
      mServerDataPort = Value
    End Set
  End Property

End Class

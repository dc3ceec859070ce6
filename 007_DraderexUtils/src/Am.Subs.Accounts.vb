' Plain data holders for Windows accounts, plus typed lists to carry them. GroupAccount holds the
' fields that users and groups share, and UserAccount inherits it and adds the user-only flags.
' UserAccounts and GroupAccounts wrap CollectionBase so that only those types go in through Add.
' The classes do no work of their own: GetUserAccountInfo and GetGroupAccountInfo create one
' object per WMI result, set every property from it and append it to the matching list. Values are
' stored exactly as set, with no checks.
Partial Public Class WindowStuff

    ''' <summary>
    ''' A user inherits every group field and adds the account flags below. GetUserAccountInfo sets
    ''' LocalAccount to an empty string instead of a WMI value, so that inherited property is blank
    ''' for users.
    ''' </summary>
    Public Class UserAccount
        Inherits GroupAccount

        ''' <summary>
        ''' Holds the text of the WMI AccountType value, as produced by ToString, not a number.
        ''' </summary>
        Private mAccountType As String
        ''' <summary>
        ''' The Boolean flags stay False until they are set; GetUserAccountInfo sets each one from
        ''' the WMI record.
        ''' </summary>
        Private mDisabled As Boolean
        Private mFullName As String
        Private mLockOut As Boolean
        Private mPasswordChangeable As Boolean
        Private mPasswordExpires As Boolean
        Private mPasswordRequired As Boolean

        Public Property AccountType() As String
            Get
                Return mAccountType
            End Get
            Set(ByVal value As String)
                mAccountType = value
            End Set
        End Property

        Public Property Disabled() As Boolean
            Get
                Return mDisabled
            End Get
            Set(ByVal value As Boolean)
                mDisabled = value
            End Set
        End Property

        Public Property Fullname() As String
            Get
                Return mFullName
            End Get
            Set(ByVal value As String)
                mFullName = value
            End Set
        End Property

        Public Property Lockout() As Boolean
            Get
                Return mLockOut
            End Get
            Set(ByVal value As Boolean)
                mLockOut = value
            End Set
        End Property

        Public Property PasswordChangeable() As Boolean
            Get
                Return mPasswordChangeable
            End Get
            Set(ByVal value As Boolean)
                mPasswordChangeable = value
            End Set
        End Property

        Public Property PasswordExpires() As Boolean
            Get
                Return mPasswordExpires
            End Get
            Set(ByVal value As Boolean)
                mPasswordExpires = value
            End Set
        End Property

        Public Property PasswordRequired() As Boolean
            Get
                Return mPasswordRequired
            End Get
            Set(ByVal value As Boolean)
                mPasswordRequired = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Add accepts only UserAccount. Reading items back goes through the CollectionBase enumerator
    ''' or List, which give Object, so callers must cast.
    ''' </summary>
    Public Class UserAccounts
        Inherits System.Collections.CollectionBase

        Public Sub Add(ByVal ua As UserAccount)
            InnerList.Add(ua)
        End Sub

        Public Sub Remove(ByVal ua As UserAccount)
            ' ArrayList.Remove drops the first element equal to ua. UserAccount does not override
            ' Equals here, so that means the same instance, and an item that is not in the list is
            ' ignored.
            InnerList.Remove(ua)
        End Sub
    End Class

    ''' <summary>
    ''' Base record shared by users and groups. Every field is a string, so SIDType and Status keep
    ''' the WMI values as text.
    ''' </summary>
    Public Class GroupAccount
        Private mCaption As String
        Private mDescription As String
        Private mDomain As String
        Private mLocalAccount As String
        Private mName As String
        Private mSID As String
        Private mSIDType As String
        Private mStatus As String

        Public Property Caption() As String
            Get
                Return mCaption
            End Get
            Set(ByVal value As String)
                mCaption = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Property Domain() As String
            Get
                Return mDomain
            End Get
            Set(ByVal value As String)
                mDomain = value
            End Set
        End Property

        Public Property LocalAccount() As String
            Get
                Return mLocalAccount
            End Get
            Set(ByVal value As String)
                mLocalAccount = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        Public Property SID() As String
            Get
                Return mSID
            End Get
            Set(ByVal value As String)
                mSID = value
            End Set
        End Property

        Public Property SIDType() As String
            Get
                Return mSIDType
            End Get
            Set(ByVal value As String)
                mSIDType = value
            End Set
        End Property

        Public Property Status() As String
            Get
                Return mStatus
            End Get
            Set(ByVal value As String)
                mStatus = value
            End Set
        End Property
    End Class

    Public Class GroupAccounts
        Inherits System.Collections.CollectionBase

        Public Sub Add(ByVal ga As GroupAccount)
            InnerList.Add(ga)
        End Sub

        Public Sub Remove(ByVal ga As GroupAccount)
            ' Same rule as UserAccounts.Remove: only the same instance is removed, and an absent
            ' item is a no-op.
            InnerList.Remove(ga)
        End Sub
    End Class

End Class

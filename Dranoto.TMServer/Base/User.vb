' Represents a server user and acts as both its own IPrincipal and IIdentity, so one object
' answers role checks, authentication state and name lookups for the .NET security interfaces. It
' stores the login values as byte arrays. Assigning the permissions object also records whether
' permissions were retrieved. CanRequestFloatingLicense reduces the floating-license fields to a
' yes/no answer. Equals and GetHashCode use the same core fields, so a User can act as a
' dictionary key as long as those fields are not changed while it is stored.
Option Strict On

Imports Dranoto.TMServer.Base
Imports Zendaren
Imports Zendaren.Components

Imports System
Imports System.Collections.Generic
Imports System.Security.Principal
Imports System.Xml.Serialization

Namespace Base

Public Class User

	Implements IPrincipal, IIdentity

#Region "Member Variables"

    Protected m_UserId As String = ""  ' Primary identifier.  Not necessarily the user's name -- maybe just a nickname or an initial... Just something to look at.
    ''' <summary>
    ''' Raw bytes; Equals compares these and the salt through ByteArrayComparer.AreEqual, and
    ''' nothing in this class transforms them.
    ''' </summary>
    Protected m_Password() As Byte
    Protected m_PasswordSalt() As Byte
    Protected m_LatestLogon As Date
    Protected m_FullName As String = ""
    Protected m_IsActive As Boolean
    ''' <summary>
    ''' Filled by the field initializer, which bypasses the Permissions setter, so
    ''' PermissionsRetrieved stays False on a new User.
    ''' </summary>
    Protected m_Permissions As UserPermissions = New UserPermissions
    Protected m_PermissionsRetrieved As Boolean
    ''' <summary>
    ''' Stays Nothing until it is set; IsInRole compares roles against it.
    ''' </summary>
    Protected m_UserRoleId As String
    Protected m_IsAuthenticated As Boolean
    Protected m_ProvideFloatingLicense As Boolean
    Protected m_FloatingLicenseLastDate As Date
    Protected m_LicenseVersion As Integer
    Protected m_Email As String

#End Region

#Region "Properties"

    Public Property UserId() As String
		Get
			Return m_UserId
		End Get
		Set(ByVal Value As String)
			m_UserId = Value
		End Set
	End Property

	Public Property LatestLogon() As Date
		Get
			Return m_LatestLogon
		End Get
		Set(ByVal Value As Date)
			m_LatestLogon = Value
		End Set
	End Property

	Public Property FullName() As String
		Get
			Return m_FullName
		End Get
		Set(ByVal Value As String)
			m_FullName = Value
		End Set
	End Property

	Public Property IsActive() As Boolean
		Get
			Return m_IsActive
		End Get
		Set(ByVal Value As Boolean)
			m_IsActive = Value
		End Set
	End Property

	Public Property Password() As Byte()
		Get
			Return m_Password
		End Get
		Set(ByVal Value As Byte())
			m_Password = Value
		End Set
	End Property

	Public Property PasswordSalt() As Byte()
		Get
			Return m_PasswordSalt
		End Get
		Set(ByVal Value As Byte())
			m_PasswordSalt = Value
		End Set
	End Property

	''' <summary>
	''' Date.MinValue is the default for an unset Date, so a new User reports False until
	''' LatestLogon is given any other value.
	''' </summary>
	Public Function HasLoggedOn() As Boolean
		If (Me.LatestLogon <> Date.MinValue) Then
			Return True
		Else
			Return False
		End If
	End Function

	Public Property Permissions() As UserPermissions
		Get
			Return m_Permissions
		End Get
		Set(ByVal Value As UserPermissions)
			' Computed before the value is stored. It is False when Value is Nothing or its
			' DefaultPermission.Level is still Integer.MaxValue, and True otherwise. A non-Nothing
			' Value whose DefaultPermission is Nothing throws here.
			Me.PermissionsRetrieved = (Not (Value Is Nothing) AndAlso Not (Value.DefaultPermission.Level = Integer.MaxValue))
			m_Permissions = Value
		End Set
	End Property

	''' <summary>
	''' Also settable on its own, so code can mark permissions retrieved without assigning new ones;
	''' the next Permissions assignment overwrites this flag.
	''' </summary>
	Public Property PermissionsRetrieved() As Boolean
		Get
			Return m_PermissionsRetrieved
		End Get
		Set(ByVal Value As Boolean)
			m_PermissionsRetrieved = Value
		End Set
	End Property

	Public Property UserRoleId() As String
		Get
			Return m_UserRoleId
		End Get
		Set(ByVal Value As String)
			m_UserRoleId = Value
		End Set
	End Property

	Public Property IsUserAuthenticated() As Boolean
		Get
			Return m_IsAuthenticated
		End Get
		Set(ByVal Value As Boolean)
			m_IsAuthenticated = Value
		End Set
	End Property

	Public Property ProvideFloatingLicense() As Boolean
		Get
			Return m_ProvideFloatingLicense
		End Get
		Set(ByVal Value As Boolean)
			m_ProvideFloatingLicense = Value
		End Set
	End Property

	Public Property FloatingLicenseLastDate() As Date
		Get
			Return m_FloatingLicenseLastDate
		End Get
		Set(ByVal Value As Date)
			m_FloatingLicenseLastDate = Value
		End Set
	End Property

	Public Property LicenseVersion() As Integer
		Get
			Return m_LicenseVersion
		End Get
		Set(ByVal Value As Integer)
			m_LicenseVersion = Value
		End Set
	End Property

	Public Property Email() As String
		Get
			Return m_Email
		End Get
		Set(ByVal Value As String)
			m_Email = Value
		End Set
	End Property

    ''' <summary>
    ''' Equality requires the exact type User, so subclasses never compare equal. It also requires
    ''' equal IsActive, LatestLogon, UserId and FullName and a match from the comparer on both the
    ''' password and the salt.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim comparer As New ByteArrayComparer
        If Not (obj Is Nothing) AndAlso obj.GetType Is GetType(User) Then
            Dim otherUser As User = CType(obj, User)
            ' Permissions, UserRoleId, Email and the license fields play no part here, so users
            ' that differ only in those compare equal.
            If otherUser.IsActive = Me.IsActive AndAlso otherUser.LatestLogon = Me.LatestLogon AndAlso _
                               String.Equals(otherUser.UserId, Me.UserId) AndAlso String.Equals(otherUser.FullName, Me.FullName) AndAlso _
                               comparer.AreEqual(otherUser.Password, Me.Password) AndAlso _
                               comparer.AreEqual(otherUser.PasswordSalt, Me.PasswordSalt) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' XORs the hashes of IsActive and LatestLogon, and of UserId and FullName when they are not
    ''' Nothing. All four are compared in Equals, so equal users hash alike. Leaving out the
    ''' password bytes only allows more collisions.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim value As Integer = Me.IsActive.GetHashCode Xor Me.LatestLogon.GetHashCode
        If Not (Me.UserId Is Nothing) Then value = value Xor Me.UserId.GetHashCode
        If Not (Me.FullName Is Nothing) Then value = value Xor Me.FullName.GetHashCode
        Return value
    End Function

    ''' <summary>
    ''' Returns UserId, which can be Nothing if it was set that way.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.UserId
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal NewUserId As String)
        Me.UserId = NewUserId
    End Sub

#End Region

#Region " IPrincipal implementation "

    ''' <summary>
    ''' Returning Me makes principal and identity the same object, so IsAuthenticated and Name
    ''' reflect this User's current fields.
    ''' </summary>
    Public ReadOnly Property Identity() As IIdentity Implements IPrincipal.Identity
        'NOTE:  In the implementation of Identity, the IIdentity is itself a User instance...
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Uses VB string equality, where Nothing equals "", so a user whose UserRoleId is Nothing
    ''' counts as being in role "". Case handling follows the Option Compare setting in force.
    ''' </summary>
    Public Function IsInRole(ByVal role As String) As Boolean Implements IPrincipal.IsInRole
        If Me.UserRoleId = role Then
            Return True
        Else
            'The 'false' below will have, no doubt, to be refined...
            Return False
        End If
    End Function

    Public ReadOnly Property AuthenticationType() As String Implements IIdentity.AuthenticationType
        Get
            Return "TeaM Server User"
        End Get
    End Property

    ''' <summary>
    ''' Reads the settable IsUserAuthenticated flag; this getter cannot change it.
    ''' </summary>
    Public ReadOnly Property IsAuthenticated() As Boolean Implements IIdentity.IsAuthenticated
        Get
            Return Me.IsUserAuthenticated
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IIdentity.Name
        Get
            Return Me.UserId
        End Get
    End Property
    ''' <summary>
    ''' True only for an active user with ProvideFloatingLicense set whose FloatingLicenseLastDate
    ''' is at or beyond the far-future literal, equals Date.MaxValue, or is not before today.
    ''' Now.Date is today at midnight, so a last date of today at any time passes, yesterday fails,
    ''' and the unset default Date.MinValue fails.
    ''' </summary>
    Public Function CanRequestFloatingLicense() As Boolean
        Dim consFloatingLicenseMaxLastDate As Date = #12/31/9999#
        If Me.IsActive AndAlso Me.ProvideFloatingLicense() Then
            If (Me.FloatingLicenseLastDate >= consFloatingLicenseMaxLastDate OrElse Me.FloatingLicenseLastDate = Date.MaxValue) OrElse Me.FloatingLicenseLastDate >= Now.Date Then

                Return True
            End If
        End If

        Return False
    End Function
#End Region

End Class
End Namespace

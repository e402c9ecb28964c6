Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Globalization

''' <summary>
''' Implements the service proxy configuration allowing the creation of more than one 
''' instance of a service.
''' </summary>
''' <remarks></remarks>
''' 
<ProgId("TMServerEnabler.ProxyConfiguration")>  _
<ComVisible(True)>  _
<ClassInterface(ClassInterfaceType.None)>  _
<Guid("ED316A18-65A5-4152-B2E0-00DAC8E8C605")>  _
Public Class ProxyConfiguration
    Implements IProxyConfiguration

    Protected m_DestinationUri As String
    Protected m_EncryptSecureConversation As Boolean
    Protected m_SignSecureConversation As Boolean
    Protected m_STRUsername As String
    Protected m_STRPassword As String
    Protected m_ReceiveEvents As Boolean

    ' Secure Token Request (STR)

    Protected m_STRDestinationUri As String
    ''' <summary>
    ''' The getter returns the stored array itself, so a caller changing that array changes this
    ''' configuration.
    ''' </summary>
    Protected m_ServerPublicKey As Byte() = Nothing
    Protected m_AllowedOperations As ProxyOperations

    Public ReadOnly Property BinaryTcpProtocol() As String Implements IProxyConfiguration.BinaryTcpProtocol
        Get
            Return "tcp://"
        End Get
    End Property

    Public Property DestinationUri() As String Implements IProxyConfiguration.DestinationUri
        Get
            Return Me.m_DestinationUri
        End Get
        Set(ByVal value As String)
            Me.m_DestinationUri = value
        End Set
    End Property

    ''' <summary>
    ''' Setting whether the SecureConversation should be encrypted
    ''' </summary>
    ''' <value><c>true</c> if [encrypt secure conversation]; otherwise, <c>false</c>.</value>
    Public Property EncryptSecureConversation() As Boolean Implements IProxyConfiguration.EncryptSecureConversation
        Get
            Return Me.m_EncryptSecureConversation
        End Get
        Set(ByVal value As Boolean)
            Me.m_EncryptSecureConversation = value
        End Set
    End Property

    ''' <summary>
    ''' Setting whether events should be received - used to sign SoapReply so
    ''' that Soap pattern is WSSecurityOneWay
    ''' </summary>
    ''' <value><c>true</c> if [receive events]; otherwise, <c>false</c>.</value>
    Public Property ReceiveEvents() As Boolean Implements IProxyConfiguration.ReceiveEvents
        Get
            Return Me.m_ReceiveEvents
        End Get
        Set(ByVal value As Boolean)
            Me.m_ReceiveEvents = value
        End Set
    End Property

    ''' <summary>
    ''' Setting whether the SecureConversation should be signed
    ''' </summary>
    ''' <value><c>true</c> if [sign secure conversation]; otherwise, <c>false</c>.</value>
    Public Property SignSecureConversation() As Boolean Implements IProxyConfiguration.SignSecureConversation
        Get
            Return Me.m_SignSecureConversation
        End Get
        Set(ByVal value As Boolean)
            Me.m_SignSecureConversation = value
        End Set
    End Property

    Public Property STRDestinationUri() As String Implements IProxyConfiguration.STRDestinationUri
        Get
            Return m_STRDestinationUri
        End Get
        Set(ByVal value As String)
            m_STRDestinationUri = value
        End Set
    End Property

    Public Property STRPassword() As String Implements IProxyConfiguration.STRPassword
        Get
            Return Me.m_STRPassword
        End Get
        Set(ByVal Value As String)
            Me.m_STRPassword = Value
        End Set
    End Property

    Public Property STRUsername() As String Implements IProxyConfiguration.STRUsername
        Get
            Return Me.m_STRUsername
        End Get
        Set(ByVal value As String)
            Me.m_STRUsername = value
        End Set
    End Property

    Public ReadOnly Property HttpProtocol() As String Implements IProxyConfiguration.HttpProtocol
        Get
            Return "http://"
        End Get
    End Property

    Public ReadOnly Property SecureHttpProtocol() As String Implements IProxyConfiguration.SecureHttpProtocol
        Get
            Return "https://"
        End Get
    End Property

    Public ReadOnly Property SoapTcpProtocol() As String Implements IProxyConfiguration.SoapTcpProtocol
        Get
            Return "soap.tcp://"
        End Get
    End Property

    Public Property ServerPublicKey() As Byte()
        Get
            Return m_ServerPublicKey
        End Get
        Set(ByVal value As Byte())
            m_ServerPublicKey = value
        End Set
    End Property

    Public Property AllowedOperations() As ProxyOperations Implements IProxyConfiguration.AllowedOperations
        Get
            Return m_AllowedOperations
        End Get
        Set(ByVal value As ProxyOperations)
            ' Assigning None is ignored. Once set, the value can be changed but never cleared back
            ' to None.
            If value <> ProxyOperations.None Then
                m_AllowedOperations = value
            End If
        End Set
    End Property

    Public Function IsHttp() As Boolean Implements IProxyConfiguration.IsHttp
            ' Check DestinationUri
            If [String].Compare(Me.DestinationUri, 0, Me.HttpProtocol, 0, Me.HttpProtocol.Length, _
                                True, CultureInfo.InvariantCulture) = 0 Then
                Return True
            End If
    End Function

    Public Function IsSoapTcp() As Boolean Implements IProxyConfiguration.IsSoapTcp
            ' Check DestinationUri
            If [String].Compare(Me.DestinationUri, 0, Me.SoapTcpProtocol, 0, Me.SoapTcpProtocol.Length, _
                                True, CultureInfo.InvariantCulture) = 0 Then
                Return True
            End If
    End Function

    Public Function IsBinaryTcp() As Boolean Implements IProxyConfiguration.IsBinaryTcp
            ' Check DestinationUri
            If [String].Compare(Me.DestinationUri, 0, Me.BinaryTcpProtocol, 0, Me.BinaryTcpProtocol.Length, _
                                True, CultureInfo.InvariantCulture) = 0 Then
                Return True
            End If
    End Function

    ''' <summary>
    ''' Checks which type of proxy is used
    ''' </summary>
    ''' <returns></returns>
    Public Function IsValid() As Boolean Implements IProxyConfiguration.IsValid
        'set to true to check false statements
        Dim return_value As Boolean = True

        ' This returns early because the protocol checks below read DestinationUri.
        If String.IsNullOrEmpty(Me.DestinationUri) = True Then
            return_value = False
            Return return_value
        End If
        'the destinationUri must be either SoapTcp, Http or SecureHttp
        If Me.IsSoapTcp = False AndAlso Me.IsHttp = False AndAlso Me.IsSecureHttp = False AndAlso IsBinaryTcp() = False Then
            return_value = False
        End If
        'if encrypt or sign is true a Username and Password is needed
        If (Me.EncryptSecureConversation = True OrElse Me.SignSecureConversation = True) _
        AndAlso (String.IsNullOrEmpty(Me.STRUsername) OrElse String.IsNullOrEmpty(Me.STRPassword)) Then
            return_value = False
        End If

        ' Secure Token Request (STR)
        If Me.AllowedOperations = ProxyOperations.None Then
            return_value = False
        End If

        Return return_value
    End Function

    ''' <summary>
    ''' Check if destinationUri is SecureHttp
    ''' </summary>
    ''' <returns></returns>
    Public Function IsSecureHttp() As Boolean Implements IProxyConfiguration.IsSecureHttp
        Dim return_value As Boolean

        'first, Protocoll check
        If [String].Compare(Me.DestinationUri, 0, Me.SecureHttpProtocol, 0, Me.SecureHttpProtocol.Length, _
                            True, CultureInfo.InvariantCulture) = 0 Then
            return_value = True
        End If
        Return return_value
    End Function

    ''' <summary>
    ''' USE only to put object in a Hashtable or Dictionary
    ''' </summary>
    ''' <returns>Hashcode of this object</returns>
    Public Overrides Function GetHashCode() As Int32
        ' The hash covers the three flags and DestinationUri. It covers the STR username and
        ' password only when STRDestinationUri is non-empty. AllowedOperations and ServerPublicKey
        ' are not part of it. Every invalid configuration hashes to 0.
        Dim returnvalue As Int32

        Try
            If IsValid() Then

                ' Init with immutable property hashcode
                returnvalue = m_EncryptSecureConversation.GetHashCode() Xor _
                        (m_SignSecureConversation.GetHashCode() << 1) Xor _
                         (m_ReceiveEvents.GetHashCode() << 2)
                If Not (m_DestinationUri Is Nothing) Then
                    returnvalue = returnvalue Xor m_DestinationUri.GetHashCode()
                End If

                ' STR
                If Not (m_STRDestinationUri Is Nothing) AndAlso m_STRDestinationUri.Length > 0 Then
                    returnvalue = returnvalue Xor _
                             m_STRDestinationUri.GetHashCode()
                    If Not (m_STRUsername Is Nothing) Then
                        returnvalue = returnvalue Xor _
                                 m_STRUsername.GetHashCode()
                    End If
                    If Not (m_STRPassword Is Nothing) Then
                        returnvalue = returnvalue Xor _
                         m_STRPassword.GetHashCode()
                    End If
                End If
            Else
                returnvalue = 0
            End If

        Catch
        End Try

        ' An exception from IsValid is swallowed before returnvalue is assigned, so this returns
        ' 0.
        Return returnvalue
    End Function 'GetHashCode

    Public Overrides Function Equals(ByVal obj As Object) As [Boolean]
        Dim other As ProxyConfiguration
        Dim returnvalue As [Boolean] = False

        ' Equal hashes and equal hashed fields make equality. The type must match exactly, so
        ' subclasses never compare equal.
        If Not (obj Is Nothing) AndAlso obj.[GetType]() Is GetType(ProxyConfiguration) Then
            other = CType(obj, ProxyConfiguration)
            If GetHashCode() = other.GetHashCode() AndAlso m_EncryptSecureConversation = other.m_EncryptSecureConversation _
                    AndAlso m_SignSecureConversation = other.m_SignSecureConversation AndAlso m_ReceiveEvents = other.m_ReceiveEvents _
                    AndAlso String.Equals(m_DestinationUri, other.m_DestinationUri) AndAlso String.Equals(m_STRDestinationUri, other.m_STRDestinationUri) _
                    AndAlso (String.IsNullOrEmpty(m_STRDestinationUri) OrElse _
                        (String.Equals(m_STRUsername, other.m_STRUsername) AndAlso String.Equals(m_STRPassword, other.m_STRPassword))) Then
                returnvalue = True
            End If
        End If

        Return returnvalue
    End Function 'Equals
End Class

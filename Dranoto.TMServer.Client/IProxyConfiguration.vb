Imports System.Runtime.InteropServices

''' <summary>
''' This is a Flags enum whose values are powers of two, so permissions combine bitwise. For
''' example, Read Or Write is 3 and adding Test gives 7. None is the empty combination.
''' </summary>
<ComVisible(True)> _
<Flags()> _
<Guid("A96E7B2F-E2D1-49eb-AA78-B4EFA8731430")> _
Public Enum ProxyOperations
    None = 0
    Read = 1
    Write = 2
    Test = 4
End Enum

''' <summary>
''' The interface is dual, so COM clients can bind early through the vtable or late through
''' IDispatch using the DispId numbers. Changing an existing DispId breaks late-bound callers.
''' </summary>
<Guid("87171116-AD06-440a-8C3E-29102E2658B6")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
<ComVisible(True)> _
Public Interface IProxyConfiguration

    <DispId(1)> _
    ReadOnly Property BinaryTcpProtocol() As String
    <DispId(2)> _
    Property EncryptSecureConversation() As Boolean
    <DispId(3)> _
    Property SignSecureConversation() As Boolean
    <DispId(4)> _
    Property DestinationUri() As String
    <DispId(5)> _
    Property STRDestinationUri() As String
    <DispId(6)> _
    Property STRUsername() As String
    <DispId(7)> _
    Property STRPassword() As String
    <DispId(8)> _
    Property ReceiveEvents() As Boolean


    ''' <summary>
    ''' These predicates and IsValid sit alongside the read-only protocol name properties.
    ''' </summary>
    <DispId(9)> _
    Function IsSoapTcp() As Boolean
    <DispId(10)> _
    Function IsHttp() As Boolean
    <DispId(11)> _
    Function IsSecureHttp() As Boolean
    <DispId(12)> _
    Function IsBinaryTcp() As Boolean
    <DispId(13)> _
    Function IsValid() As Boolean

    <DispId(14)> _
    ReadOnly Property HttpProtocol As String
    <DispId(15)> _
    ReadOnly Property SoapTcpProtocol As String
    <DispId(16)> _
    ReadOnly Property SecureHttpProtocol As String
    <DispId(19)> _
    Property AllowedOperations As ProxyOperations
End Interface

Imports System
Imports System.Runtime.InteropServices

Namespace Base
''' <summary>
''' Holds one of the four scheme prefixes defined below, each ending in "://", so the output of
''' ProtocolPrefixFromUri can be passed straight to the constructor.
''' </summary>
Public Class Protocol
    Public Const Http As String = "http://"
    Public Const SoapTcp As String = "soap.tcp://"
    Public Const SecureHttp As String = "https://"
    Public Const BinaryTcp As String = "tcp://"

    Sub New(ByVal protocolPrefix As String)
        ' Anything else is rejected, including a bare scheme without the separator such as "http".
        ' String.Format puts the rejected prefix into the resource message.
        If protocolPrefix <> Protocol.Http _
            AndAlso protocolPrefix <> Protocol.SecureHttp _
            AndAlso protocolPrefix <> Protocol.SoapTcp _
            AndAlso protocolPrefix <> Protocol.BinaryTcp Then

            Throw New ApplicationException( _
                String.Format( _
                    My.Resources.Exceptions.InvalidProtocolPrefix, protocolPrefix))
        End If
        m_ProtocolPrefix = protocolPrefix
    End Sub

    Protected m_ProtocolPrefix As String
    Public ReadOnly Property ProtocolPrefix() As String
        Get
            Return m_ProtocolPrefix
        End Get
    End Property

    Public Shared Function ProtocolPrefixFromUri(ByVal uri As String) As String
        If uri Is Nothing Then Throw New ArgumentNullException("uri")
        If uri.IndexOf("://") < 0 Then
            Throw New ArgumentException( _
                String.Format(My.Resources.Exceptions.NoProtocolSeparatorInUri, "uri"))
        End If
        Dim result As String = uri.Substring(0,
                               uri.IndexOf("://") + "://".Length)
        Return result
    End Function

    Public Shared Function ProtocolFromUri(ByVal uri As String) As Protocol
        Return New Protocol(ProtocolPrefixFromUri(uri))
    End Function

End Class
End Namespace

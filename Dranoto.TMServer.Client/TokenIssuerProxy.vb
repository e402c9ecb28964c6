Imports Microsoft.Web.Services3.Messaging
Imports Microsoft.Web.Services3.Security.Tokens
Imports Dranoto.TMServer.Base
Imports Zendaren.Components.Security
Imports Zendaren.Components.Utilities
Imports Microsoft.Web.Services3
Imports Microsoft.Web.Services3.Addressing

''' <summary>
''' The class inherits the WSE 3 SoapClient, so both methods use its Destination and
''' SendRequestResponse. Each method sets Destination before sending.
''' </summary>
Friend Class TokenIssuerProxy
    Inherits SoapClient

    ''' <summary>
    ''' The salt is 10 characters long. The same count is sent in SaltLength and is appended as text
    ''' to the signature input.
    ''' </summary>
    Private Const SaltValueSize As Integer = 10

    ''' <summary>
    ''' A fresh AES key is created and encrypted with the server RSA key, and the salted credentials
    ''' are encrypted with the AES key. A signature is added and the request goes to GetSct. The
    ''' server's RSA signature on the reply is then verified before an SCT is built from the same
    ''' AES key.
    ''' </summary>
    Friend Function RequestSecurityContextToken(ByVal Configuration As ProxyConfiguration) As SecurityContextToken

        ' --- Cipher the password and then check the signature ---
        Dim aesKey, encUsername, encPassword, encSignPassword As Byte()
        Dim envelope As New SoapEnvelope
        Dim rije As New RijndaelEncryption

        ' --- Generate the request message to issue the token ---
        Dim wr As New SctRequestMessage

        ' A new 32-byte (256-bit) key is made on each call, so every token request has its own
        ' session key.
        aesKey = GetCryptoRandomBytes(32)
        rije.SetKeyAndInitVector(aesKey)

        ' --- Obtain the server public key if not known yet ---
        If Configuration.ServerPublicKey Is Nothing Then
            Configuration.ServerPublicKey = GetServerPublicKey(Configuration)
        End If

        ' --- Encrypt AES Key using server public key ---
        wr.AESKey = RSAEncryption.Encrypt(aesKey, Configuration.ServerPublicKey)

        ' --- Obtain the salt for password encryption ---
        Dim salt As String = GetCryptoRandomBytesAsString(SaltValueSize, SaltValueSize)

        ' Here Encrypt takes and returns a string whose UTF-8 bytes are sent. The byte-array
        ' overload is used later for the signature. The salt is prefixed to each credential before
        ' encryption.
        encUsername = System.Text.Encoding.UTF8.GetBytes(rije.Encrypt(salt & Configuration.STRUsername))
        encPassword = System.Text.Encoding.UTF8.GetBytes(rije.Encrypt(salt & Configuration.STRPassword))

        wr.Password = encPassword
        wr.Username = encUsername

        wr.SaltLength = SaltValueSize

        ' --- Generate signature on AES key ---
        encSignPassword = System.Text.Encoding.UTF8.GetBytes(Convert.ToBase64String(encUsername) & Convert.ToBase64String(encPassword) & Convert.ToBase64String(aesKey) & SaltValueSize.ToString(System.Globalization.CultureInfo.InvariantCulture))
        encSignPassword = PasswordHashing.CreateHashedPassword(encSignPassword, New Byte() {})
        Dim encSignature As Byte() = rije.Encrypt(encSignPassword)

        wr.Signature = encSignature

        ' --- Send the message to the server ---
        MyBase.Destination = New EndpointReference(New System.Uri(Configuration.STRDestinationUri))
        ' The Action header and the method name passed to SendRequestResponse both identify the
        ' GetSct operation.
        envelope.Context.Addressing.Action = New Action("http://www.vendor.example/schema/TMServer/GetSct")
        envelope.SetBodyObject(wr)

        ' --- Obtain the response message ---
        Dim response As SctResponseMessage = CType(MyBase.SendRequestResponse("GetSct", envelope).GetBodyObject(GetType(SctResponseMessage)), SctResponseMessage)

        If response Is Nothing Then
            Throw New TMServerEnablerException(ExHandler.GetString("InvalidSctResponse"))
        End If

        ' --- Verify the signature of the token response ---
        Dim myHash As Byte() = System.Text.Encoding.UTF8.GetBytes(response.SctIdentifier & response.SctExpiryTime & Convert.ToBase64String(aesKey))
        myHash = PasswordHashing.CreateHashedPassword(myHash, New Byte() {})
        Dim rsaServer As System.Security.Cryptography.RSACryptoServiceProvider = CType(RSAUtilities.GetRSAFromSnkBytes(Configuration.ServerPublicKey), System.Security.Cryptography.RSACryptoServiceProvider)

        If Not rsaServer.VerifyHash(myHash, System.Security.Cryptography.CryptoConfig.MapNameToOID("SHA1"), response.Signature) Then
            Throw New TMServerEnablerException(ExHandler.GetString("InvalidSctResponseSignature"))
        End If

        ' --- Create the new token ---
        Dim sct As New Microsoft.Web.Services3.Security.Tokens.SecurityContextToken(response.SctIdentifier)

        ' The token's key comes from the same AES key the server received, through GetBytes with
        ' length 32.
        sct.KeyBytes = GetBytes(aesKey, 32)

        Dim sctExpiry As DateTime = ReadDateTimeLocal(response.SctExpiryTime)
        sct.LifeTime = New Microsoft.Web.Services3.Security.LifeTime(sctExpiry)

        ' The token applies to the service endpoint (DestinationUri) but names the separate
        ' token-issuing endpoint (STRDestinationUri) as its issuer.
        sct.AppliesTo = New Microsoft.Web.Services3.Design.AppliesTo(New Uri(Configuration.DestinationUri))
        sct.TokenIssuer = CType(New Uri(Configuration.STRDestinationUri), EndpointReference)

        Return sct

    End Function

    ''' <summary>
    ''' The envelope body is empty and only the Action header selects the operation. The reply body
    ''' is a Base64 string, which is decoded into the SNK key bytes that RSAEncryption and
    ''' RSAUtilities use.
    ''' </summary>
    Private Function GetServerPublicKey(ByVal Configuration As ProxyConfiguration) As Byte()

        Dim envelope As New SoapEnvelope

        ' --- Send the message to the server ---
        MyBase.Destination = New EndpointReference(New System.Uri(Configuration.STRDestinationUri))
        envelope.Context.Addressing.Action = New Action("http://www.vendor.example/schema/TMServer/GetServerPublicKey")

        ' --- Obtain the public key response message ---
        Dim pkSnk As String = CStr(MyBase.SendRequestResponse("GetServerPublicKey", envelope).GetBodyObject(GetType(String)))

        Return Convert.FromBase64String(pkSnk)

    End Function

End Class

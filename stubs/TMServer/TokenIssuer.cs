// Stands in for the TM server (TEAMserver): its token issuer at <base>/WebService/TokenIssuer.ashx,
// which answers the two actions TokenIssuerProxy (TMServerEnabler) sends: GetServerPublicKey (the server's
// RSA public key blob, Base64) and GetSct (checks the user and password the client encrypted and
// issues a security context token, signed so that TokenIssuerProxy's check passes). The tokens it
// issues are kept in a TokenStore that the SOAP service checks every request against.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using Dranoto.TMServer.Base;
using Microsoft.Web.Services3;
using Microsoft.Web.Services3.Messaging;
using Zendaren.Components.Security;

namespace TMServer
{
    /// <summary>A token the issuer handed out: its identifier and when it expires (UTC).</summary>
    public sealed class IssuedToken
    {
        public string Identifier { get; set; }
        public DateTime ExpiresUtc { get; set; }
    }

    /// <summary>The tokens issued so far, shared by the token issuer and the SOAP service.</summary>
    public sealed class TokenStore
    {
        private readonly object sync = new object();
        private readonly Dictionary<string, IssuedToken> tokens = new Dictionary<string, IssuedToken>(StringComparer.Ordinal);

        public IssuedToken Issue(TimeSpan lifetime)
        {
            // Whole seconds: the expiry goes on the wire as text and must read back the same.
            DateTime now = DateTime.UtcNow;
            IssuedToken token = new IssuedToken
            {
                Identifier = "urn:uuid:" + Guid.NewGuid().ToString("D"),
                ExpiresUtc = new DateTime(now.Ticks - now.Ticks % TimeSpan.TicksPerSecond, DateTimeKind.Utc) + lifetime,
            };
            lock (sync)
            {
                tokens.Add(token.Identifier, token);
            }
            return token;
        }

        /// <summary>The token with this identifier, or null when none was issued; an expired token is forgotten and null.</summary>
        public IssuedToken Find(string identifier, out bool expired)
        {
            expired = false;
            lock (sync)
            {
                IssuedToken token;
                if (identifier == null || !tokens.TryGetValue(identifier, out token))
                {
                    return null;
                }
                if (token.ExpiresUtc <= DateTime.UtcNow)
                {
                    tokens.Remove(identifier);
                    expired = true;
                    return null;
                }
                return token;
            }
        }
    }

    /// <summary>The token issuer service (register it with SoapReceivers).</summary>
    public sealed class TokenIssuer : SoapService
    {
        private const string IncorrectCredentials = "The user name or password is incorrect.";

        private readonly Settings settings;
        private readonly TokenStore tokens;
        private readonly RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(2048);

        public TokenIssuer(Settings settings, TokenStore tokens)
        {
            if (settings == null) throw new ArgumentNullException("settings");
            if (tokens == null) throw new ArgumentNullException("tokens");
            this.settings = settings;
            this.tokens = tokens;
        }

        protected override SoapEnvelope ReceiveRequest(SoapEnvelope request)
        {
            SoapEnvelope reply = new SoapEnvelope();
            string action = TMServerSoapService.ActionName(request);
            switch (action)
            {
                case "GetServerPublicKey":
                    lock (rsa)
                    {
                        reply.SetBodyObject(Convert.ToBase64String(rsa.ExportCspBlob(false)));
                    }
                    break;
                case "GetSct":
                    reply.SetBodyObject(GetSct((SctRequestMessage)request.GetBodyObject(typeof(SctRequestMessage))));
                    break;
                default:
                    throw new InvalidOperationException("The token issuer has no action '" + action + "'.");
            }
            return reply;
        }

        /// <summary>
        /// Undoes what TokenIssuerProxy.RequestSecurityContextToken did: the AES key under the
        /// server's public key, the signature (the AES-encrypted SHA-1 of the request's fields), and
        /// user name and password (salt + text, AES-encrypted, Base64, as UTF-8 bytes).
        /// </summary>
        private SctResponseMessage GetSct(SctRequestMessage request)
        {
            if (request == null || request.AESKey == null || request.Username == null || request.Password == null || request.Signature == null)
            {
                throw new ArgumentException("The token request is incomplete.");
            }
            byte[] aesKey;
            try
            {
                lock (rsa)
                {
                    aesKey = rsa.Decrypt(request.AESKey, false);
                }
            }
            catch (CryptographicException)
            {
                throw new InvalidOperationException("The token request's key was not encrypted with this server's public key.");
            }
            RijndaelEncryption rijndael = new RijndaelEncryption();
            rijndael.SetKeyAndInitVector(aesKey);
            string signed = Convert.ToBase64String(request.Username) + Convert.ToBase64String(request.Password) +
                Convert.ToBase64String(aesKey) + request.SaltLength.ToString(CultureInfo.InvariantCulture);
            byte[] signature = rijndael.Encrypt(PasswordHashing.CreateHashedPassword(Encoding.UTF8.GetBytes(signed), new byte[0]));
            if (!signature.SequenceEqual(request.Signature))
            {
                throw new InvalidOperationException("The token request's signature is not valid.");
            }
            string user = Decrypt(request.Username, aesKey, request.SaltLength);
            string password = Decrypt(request.Password, aesKey, request.SaltLength);
            if (user == null || password == null || !settings.CheckUser(user, password))
            {
                throw new UnauthorizedAccessException(IncorrectCredentials);
            }

            IssuedToken token = tokens.Issue(TimeSpan.FromSeconds(settings.TokenLifetimeSeconds));
            string expiry = XmlConvert.ToString(token.ExpiresUtc, XmlDateTimeSerializationMode.Utc);
            byte[] hash = PasswordHashing.CreateHashedPassword(
                Encoding.UTF8.GetBytes(token.Identifier + expiry + Convert.ToBase64String(aesKey)), new byte[0]);
            SctResponseMessage response = new SctResponseMessage { SctIdentifier = token.Identifier, SctExpiryTime = expiry };
            lock (rsa)
            {
                response.Signature = rsa.SignHash(hash, CryptoConfig.MapNameToOID("SHA1"));
            }
            return response;
        }

        /// <summary>The text without its salt, or null when the bytes are not what the client sends.</summary>
        private static string Decrypt(byte[] sent, byte[] key, int saltLength)
        {
            string text;
            try
            {
                byte[] iv = new byte[16];
                Array.Copy(key, iv, Math.Min(16, key.Length));
                byte[] encrypted = Convert.FromBase64String(Encoding.UTF8.GetString(sent));
                using (RijndaelManaged rijndael = new RijndaelManaged())
                using (ICryptoTransform decryptor = rijndael.CreateDecryptor(key, iv))
                using (MemoryStream output = new MemoryStream())
                {
                    using (CryptoStream crypto = new CryptoStream(output, decryptor, CryptoStreamMode.Write))
                    {
                        crypto.Write(encrypted, 0, encrypted.Length);
                    }
                    text = Encoding.UTF8.GetString(output.ToArray());
                }
            }
            catch (FormatException)
            {
                return null;
            }
            catch (CryptographicException)
            {
                return null;
            }
            return saltLength < 0 || saltLength > text.Length ? null : text.Substring(saltLength);
        }
    }
}

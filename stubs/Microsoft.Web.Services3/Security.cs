// Stands in for WSE 3.0 (Microsoft.Web.Services3): the security types TMServerEnabler uses
// (SecurityContextToken, LifeTime, AppliesTo, EncryptedData, MessageSignature) and the
// security part of a message's context. Nothing here encrypts or signs: the token travels as
// its identifier and expiry in the wsse:Security header, and EncryptedData / MessageSignature
// travel as marker elements that name the token (see WireFormat in SoapEnvelope.cs).
using System;
using System.Collections.ObjectModel;
using Microsoft.Web.Services3.Addressing;
using Microsoft.Web.Services3.Design;
using Microsoft.Web.Services3.Security.Tokens;

namespace Microsoft.Web.Services3.Security
{
    /// <summary>The security part of a message's context.</summary>
    public class SecurityHeader
    {
        private readonly Collection<SecurityContextToken> _tokens = new Collection<SecurityContextToken>();
        private readonly Collection<object> _elements = new Collection<object>();

        /// <summary>Tokens carried by the message.</summary>
        public Collection<SecurityContextToken> Tokens { get { return _tokens; } }

        /// <summary>EncryptedData and MessageSignature markers.</summary>
        public Collection<object> Elements { get { return _elements; } }
    }

    /// <summary>When a token stops being valid.</summary>
    public class LifeTime
    {
        public LifeTime(DateTime expires)
        {
            Expires = expires;
        }

        public DateTime Expires { get; private set; }

        public bool IsExpired
        {
            get { return Expires.ToUniversalTime() <= DateTime.UtcNow; }
        }
    }

    /// <summary>Asks for the message to be encrypted with the token (carried as a marker only).</summary>
    public class EncryptedData
    {
        public EncryptedData(SecurityContextToken token)
        {
            if (token == null) throw new ArgumentNullException("token");
            Token = token;
        }

        public SecurityContextToken Token { get; private set; }
    }

    /// <summary>Asks for the message to be signed with the token (carried as a marker only).</summary>
    public class MessageSignature
    {
        public MessageSignature(SecurityContextToken token)
        {
            if (token == null) throw new ArgumentNullException("token");
            Token = token;
        }

        public SecurityContextToken Token { get; private set; }
    }
}

namespace Microsoft.Web.Services3.Security.Tokens
{
    /// <summary>A security context token issued by a token issuer. Only Identifier and
    /// LifeTime.Expires go on the wire; KeyBytes, AppliesTo and TokenIssuer stay local.</summary>
    public class SecurityContextToken
    {
        public SecurityContextToken(string identifier)
        {
            if (identifier == null) throw new ArgumentNullException("identifier");
            Identifier = identifier;
        }

        public string Identifier { get; private set; }
        public byte[] KeyBytes { get; set; }
        public LifeTime LifeTime { get; set; }
        public AppliesTo AppliesTo { get; set; }
        public EndpointReference TokenIssuer { get; set; }
    }
}

namespace Microsoft.Web.Services3.Design
{
    /// <summary>The service a token is meant for (set by TMServerEnabler, read by nothing here).</summary>
    public class AppliesTo
    {
        public AppliesTo(Uri address)
        {
        }
    }
}

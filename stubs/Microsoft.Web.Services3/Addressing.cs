// Stands in for WSE 3.0 (Microsoft.Web.Services3): the addressing types that TMServerEnabler and the
// stand-in TM server use (EndpointReference, Action) and the addressing part of a message's context.
using System;

namespace Microsoft.Web.Services3.Addressing
{
    /// <summary>Where a message goes: an address URI (http://, https:// or soap.tcp://).
    /// Two references are equal when their addresses are equal.</summary>
    public class EndpointReference
    {
        public EndpointReference(Uri address)
        {
            if (address == null) throw new ArgumentNullException("address");
            Address = address;
        }

        public Uri Address { get; private set; }

        public static implicit operator EndpointReference(Uri address)
        {
            return address == null ? null : new EndpointReference(address);
        }

        public override bool Equals(object obj)
        {
            var other = obj as EndpointReference;
            return other != null && Uri.Compare(Address, other.Address, UriComponents.AbsoluteUri,
                UriFormat.SafeUnescaped, StringComparison.OrdinalIgnoreCase) == 0;
        }

        public override int GetHashCode()
        {
            return StringComparer.OrdinalIgnoreCase.GetHashCode(Address.AbsoluteUri);
        }

        public override string ToString()
        {
            return Address.AbsoluteUri;
        }
    }

    /// <summary>The WS-Addressing action of a message (sent as wsa:Action and as the HTTP SOAPAction).</summary>
    public class Action
    {
        public Action(string value)
        {
            if (value == null) throw new ArgumentNullException("value");
            Value = value;
        }

        public string Value { get; private set; }
    }

    /// <summary>The addressing headers of a message: its action and the address it was sent to.</summary>
    public class AddressingHeaders
    {
        public Action Action { get; set; }

        /// <summary>The wsa:To of a received message (set by the sender from its Destination).</summary>
        public Uri To { get; set; }
    }
}

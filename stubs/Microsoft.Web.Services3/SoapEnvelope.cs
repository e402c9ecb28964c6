// Stands in for WSE 3.0 (Microsoft.Web.Services3): SoapEnvelope, a SOAP 1.1 envelope held as an
// XmlDocument for TMServerEnabler and the stand-in TM server, with its body object read and written through XmlSerializer and its context
// (addressing action, security tokens and markers) kept apart from the XML until it is sent.
//
// Wire format of the header, written just before a message is sent and read back when a
// message is received, so both client and server see the same Action, To and tokens:
//   <soap:Header>   soap = http://schemas.xmlsoap.org/soap/envelope/
//     <wsa:Action>action</wsa:Action>          wsa = http://schemas.xmlsoap.org/ws/2004/08/addressing
//     <wsa:To>destination address</wsa:To>
//     <wsse:Security>                          wsse = http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd
//       <wsc:SecurityContextToken>             wsc = http://schemas.xmlsoap.org/ws/2005/02/sc
//         <wsc:Identifier>token identifier</wsc:Identifier>
//         <wsu:Expires>UTC xs:dateTime</wsu:Expires>   wsu = http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd
//       </wsc:SecurityContextToken>
//       <xenc:EncryptedData><wsc:Identifier>token identifier</wsc:Identifier></xenc:EncryptedData>   xenc = http://www.w3.org/2001/04/xmlenc#  (marker only, not read back)
//       <ds:Signature><wsc:Identifier>token identifier</wsc:Identifier></ds:Signature>             ds = http://www.w3.org/2000/09/xmldsig#  (marker only, not read back)
//     </wsse:Security>
//     ... any other header elements the caller added (kept as they are) ...
//   </soap:Header>
// A fault is <soap:Fault><faultcode>soap:Server</faultcode><faultstring>message</faultstring></soap:Fault>
// as the first element of the body.
using System;
using System.IO;
using System.Text;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Web.Services3.Addressing;
using Action = Microsoft.Web.Services3.Addressing.Action;
using Microsoft.Web.Services3.Security;
using Microsoft.Web.Services3.Security.Tokens;

namespace Microsoft.Web.Services3
{
    /// <summary>A SOAP 1.1 envelope. A new one holds an Envelope with an empty Body and no Header.</summary>
    public class SoapEnvelope : XmlDocument
    {
        private SoapContext _context;

        public SoapEnvelope()
        {
            XmlResolver = null;
            XmlElement envelope = CreateElement(WireFormat.SoapPrefix, "Envelope", WireFormat.SoapNs);
            AppendChild(envelope);
            envelope.AppendChild(CreateElement(WireFormat.SoapPrefix, "Body", WireFormat.SoapNs));
        }

        /// <summary>Action, To and security tokens of the message. For a loaded message they are
        /// read from its header.</summary>
        public SoapContext Context
        {
            get
            {
                if (_context == null) _context = WireFormat.ReadContext(this);
                return _context;
            }
        }

        /// <summary>The soap:Header element, or null when the envelope has none (see CreateHeader).</summary>
        public XmlElement Header { get { return SoapChild("Header"); } }

        public XmlElement Body { get { return SoapChild("Body"); } }

        /// <summary>Returns the soap:Header, adding it before the body when there is none.</summary>
        public XmlElement CreateHeader()
        {
            XmlElement header = Header;
            if (header == null)
            {
                header = CreateElement(WireFormat.SoapPrefix, "Header", WireFormat.SoapNs);
                DocumentElement.InsertBefore(header, DocumentElement.FirstChild);
            }
            return header;
        }

        /// <summary>Replaces the body's content with obj written by an XmlSerializer for obj's type.</summary>
        public void SetBodyObject(object obj)
        {
            if (obj == null) throw new ArgumentNullException("obj");
            var serializer = new XmlSerializer(obj.GetType());
            var buffer = new MemoryStream();
            serializer.Serialize(buffer, obj);
            buffer.Position = 0;
            var written = new XmlDocument { XmlResolver = null };
            written.Load(buffer);
            XmlElement body = Body;
            body.RemoveAll();
            body.AppendChild(ImportNode(written.DocumentElement, true));
        }

        /// <summary>Reads the body's first element with an XmlSerializer for type; null when the
        /// body is empty. Throws InvalidOperationException when the element is not of that type.</summary>
        public object GetBodyObject(Type type)
        {
            if (type == null) throw new ArgumentNullException("type");
            XmlElement element = FirstElement(Body);
            if (element == null) return null;
            using (var reader = new XmlNodeReader(element))
            {
                return new XmlSerializer(type).Deserialize(reader);
            }
        }

        /// <summary>True when the body holds a soap:Fault.</summary>
        public bool IsFault
        {
            get
            {
                XmlElement element = FirstElement(Body);
                return element != null && element.LocalName == "Fault" && element.NamespaceURI == WireFormat.SoapNs;
            }
        }

        /// <summary>An envelope holding a soap:Fault with the exception's message as faultstring
        /// (faultcode soap:Server). A client that receives it throws a SoapException with that message.</summary>
        public static SoapEnvelope CreateFault(Exception error)
        {
            if (error == null) throw new ArgumentNullException("error");
            var envelope = new SoapEnvelope();
            XmlElement fault = envelope.CreateElement(WireFormat.SoapPrefix, "Fault", WireFormat.SoapNs);
            XmlElement code = envelope.CreateElement("faultcode");
            code.InnerText = WireFormat.SoapPrefix + ":Server";
            XmlElement text = envelope.CreateElement("faultstring");
            text.InnerText = error.Message;
            fault.AppendChild(code);
            fault.AppendChild(text);
            envelope.Body.AppendChild(fault);
            return envelope;
        }

        internal SoapException FaultToException()
        {
            XmlElement fault = FirstElement(Body);
            string code = null, text = null;
            foreach (XmlNode node in fault.ChildNodes)
            {
                if (node.LocalName == "faultcode") code = node.InnerText.Trim();
                else if (node.LocalName == "faultstring") text = node.InnerText;
            }
            string codeName = code == null ? "Server" : code.Substring(code.IndexOf(':') + 1);
            return new SoapException(text ?? "SOAP fault", new XmlQualifiedName(codeName, WireFormat.SoapNs));
        }

        /// <summary>Writes Context into the header (replacing what an earlier send wrote).</summary>
        internal void WriteContext(Uri to)
        {
            SoapContext context = Context;
            if (to != null) context.Addressing.To = to;
            WireFormat.WriteContext(this, context);
        }

        internal byte[] ToBytes()
        {
            var buffer = new MemoryStream();
            using (XmlWriter writer = XmlWriter.Create(buffer, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
            {
                WriteTo(writer);
            }
            return buffer.ToArray();
        }

        internal static SoapEnvelope FromBytes(byte[] data, int count)
        {
            var envelope = new SoapEnvelope();
            envelope.Load(new MemoryStream(data, 0, count));
            return envelope;
        }

        internal static XmlElement FirstElement(XmlNode parent)
        {
            if (parent == null) return null;
            foreach (XmlNode node in parent.ChildNodes)
            {
                var element = node as XmlElement;
                if (element != null) return element;
            }
            return null;
        }

        private XmlElement SoapChild(string localName)
        {
            if (DocumentElement == null) return null;
            foreach (XmlNode node in DocumentElement.ChildNodes)
            {
                if (node.NodeType == XmlNodeType.Element && node.LocalName == localName && node.NamespaceURI == WireFormat.SoapNs)
                    return (XmlElement)node;
            }
            return null;
        }
    }

    /// <summary>What travels with a message besides its body.</summary>
    public class SoapContext
    {
        private readonly AddressingHeaders _addressing = new AddressingHeaders();
        private readonly SecurityHeader _security = new SecurityHeader();

        public AddressingHeaders Addressing { get { return _addressing; } }
        public SecurityHeader Security { get { return _security; } }
    }

    /// <summary>Names and namespaces of the header elements (see the comment at the top of this file).</summary>
    internal static class WireFormat
    {
        internal const string SoapNs = "http://schemas.xmlsoap.org/soap/envelope/";
        internal const string SoapPrefix = "soap";
        internal const string WsaNs = "http://schemas.xmlsoap.org/ws/2004/08/addressing";
        internal const string WsseNs = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd";
        internal const string WsuNs = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd";
        internal const string WscNs = "http://schemas.xmlsoap.org/ws/2005/02/sc";
        internal const string XencNs = "http://www.w3.org/2001/04/xmlenc#";
        internal const string DsNs = "http://www.w3.org/2000/09/xmldsig#";

        internal static void WriteContext(SoapEnvelope envelope, SoapContext context)
        {
            XmlElement header = envelope.Header;
            if (header != null)
            {
                for (int i = header.ChildNodes.Count - 1; i >= 0; i--)
                {
                    XmlNode node = header.ChildNodes[i];
                    if ((node.NamespaceURI == WsaNs && (node.LocalName == "Action" || node.LocalName == "To")) ||
                        (node.NamespaceURI == WsseNs && node.LocalName == "Security"))
                        header.RemoveChild(node);
                }
            }

            var written = new System.Collections.Generic.List<XmlElement>();
            if (context.Addressing.Action != null)
                written.Add(Text(envelope, "wsa", "Action", WsaNs, context.Addressing.Action.Value));
            if (context.Addressing.To != null)
                written.Add(Text(envelope, "wsa", "To", WsaNs, context.Addressing.To.AbsoluteUri));

            SecurityHeader security = context.Security;
            if (security.Tokens.Count > 0 || security.Elements.Count > 0)
            {
                XmlElement sec = envelope.CreateElement("wsse", "Security", WsseNs);
                foreach (SecurityContextToken token in security.Tokens)
                {
                    XmlElement sct = envelope.CreateElement("wsc", "SecurityContextToken", WscNs);
                    sct.AppendChild(Text(envelope, "wsc", "Identifier", WscNs, token.Identifier));
                    if (token.LifeTime != null)
                        sct.AppendChild(Text(envelope, "wsu", "Expires", WsuNs,
                            XmlConvert.ToString(token.LifeTime.Expires, XmlDateTimeSerializationMode.Utc)));
                    sec.AppendChild(sct);
                }
                foreach (object element in security.Elements)
                {
                    XmlElement marker;
                    SecurityContextToken token;
                    if (element is EncryptedData)
                    {
                        marker = envelope.CreateElement("xenc", "EncryptedData", XencNs);
                        token = ((EncryptedData)element).Token;
                    }
                    else if (element is MessageSignature)
                    {
                        marker = envelope.CreateElement("ds", "Signature", DsNs);
                        token = ((MessageSignature)element).Token;
                    }
                    else
                    {
                        throw new NotSupportedException("Security element of type " + element.GetType() + " is not supported.");
                    }
                    marker.AppendChild(Text(envelope, "wsc", "Identifier", WscNs, token.Identifier));
                    sec.AppendChild(marker);
                }
                written.Add(sec);
            }

            if (written.Count == 0) return;
            header = envelope.CreateHeader();
            XmlNode before = header.FirstChild;
            foreach (XmlElement element in written) header.InsertBefore(element, before);
        }

        internal static SoapContext ReadContext(SoapEnvelope envelope)
        {
            var context = new SoapContext();
            XmlElement header = envelope.Header;
            if (header == null) return context;
            foreach (XmlNode node in header.ChildNodes)
            {
                if (node.NodeType != XmlNodeType.Element) continue;
                if (node.NamespaceURI == WsaNs && node.LocalName == "Action")
                    context.Addressing.Action = new Action(node.InnerText.Trim());
                else if (node.NamespaceURI == WsaNs && node.LocalName == "To")
                    context.Addressing.To = new Uri(node.InnerText.Trim());
                else if (node.NamespaceURI == WsseNs && node.LocalName == "Security")
                    ReadSecurity((XmlElement)node, context.Security);
            }
            return context;
        }

        private static void ReadSecurity(XmlElement sec, SecurityHeader security)
        {
            foreach (XmlNode node in sec.ChildNodes)
            {
                if (node.NodeType != XmlNodeType.Element) continue;
                string id = ChildText(node, "Identifier", WscNs);
                if (node.NamespaceURI == WscNs && node.LocalName == "SecurityContextToken" && id != null)
                {
                    var token = new SecurityContextToken(id);
                    string expires = ChildText(node, "Expires", WsuNs);
                    if (expires != null)
                        token.LifeTime = new LifeTime(XmlConvert.ToDateTime(expires, XmlDateTimeSerializationMode.Utc));
                    security.Tokens.Add(token);
                }
            }
        }

        private static string ChildText(XmlNode parent, string localName, string ns)
        {
            foreach (XmlNode node in parent.ChildNodes)
                if (node.NodeType == XmlNodeType.Element && node.LocalName == localName && node.NamespaceURI == ns)
                    return node.InnerText.Trim();
            return null;
        }

        private static XmlElement Text(XmlDocument doc, string prefix, string localName, string ns, string value)
        {
            XmlElement element = doc.CreateElement(prefix, localName, ns);
            element.InnerText = value;
            return element;
        }
    }
}

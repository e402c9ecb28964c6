// Stands in for WSE 3.0 (Microsoft.Web.Services3): the transports behind SoapClient and
// SoapReceivers.
//
// http:// and https://: SOAP 1.1 over HTTP POST (HttpWebRequest), Content-Type
//   "text/xml; charset=utf-8", SOAPAction header = "<wsa:Action>" in quotes. The reply is the
//   response body: 200 with an envelope, 202 with an empty body for a one-way message, 500 with
//   a soap:Fault envelope when the receiver failed.
// soap.tcp://host:port/path: one TCP connection per message. Each frame is a 4-byte big-endian
//   length followed by that many bytes of the UTF-8 envelope. The client writes one frame and
//   reads one frame back: the reply envelope (which may be a soap:Fault), or an empty frame
//   (length 0) as the acknowledgement of a one-way message, sent once the receiver has handled
//   it. The listener picks the receiver by the path of the message's wsa:To. A port must be
//   given. A host that names this machine ("localhost" or its host name) is reached on
//   127.0.0.1, where SoapReceivers listens. Like HttpWebRequest, a send or reply that takes
//   longer than 100 seconds fails with an IOException.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Xml;

namespace Microsoft.Web.Services3.Messaging
{
    internal static class Transport
    {
        /// <summary>Sends the envelope (context already written) and returns the reply, or null
        /// when the receiver sent none. A fault in the reply is thrown as SoapException.</summary>
        internal static SoapEnvelope Send(SoapEnvelope envelope, Uri to)
        {
            SoapEnvelope reply;
            if (to.Scheme == Uri.UriSchemeHttp || to.Scheme == Uri.UriSchemeHttps)
                reply = SendHttp(envelope, to);
            else if (to.Scheme == "soap.tcp")
                reply = SendTcp(envelope, to);
            else
                throw new NotSupportedException("Unsupported transport: " + to.Scheme);
            if (reply != null && reply.IsFault) throw reply.FaultToException();
            return reply;
        }

        private static SoapEnvelope SendHttp(SoapEnvelope envelope, Uri to)
        {
            byte[] data = envelope.ToBytes();
            var request = (HttpWebRequest)WebRequest.Create(to);
            request.Method = "POST";
            request.ContentType = "text/xml; charset=utf-8";
            var action = envelope.Context.Addressing.Action;
            request.Headers["SOAPAction"] = "\"" + (action == null ? string.Empty : action.Value) + "\"";
            request.ServicePoint.Expect100Continue = false;
            request.ContentLength = data.Length;
            using (Stream body = request.GetRequestStream())
            {
                body.Write(data, 0, data.Length);
            }
            try
            {
                using (var response = (HttpWebResponse)request.GetResponse())
                {
                    return ReadHttpReply(response);
                }
            }
            catch (WebException error) when (error.Response != null)
            {
                SoapEnvelope fault;
                using (var response = (HttpWebResponse)error.Response)
                {
                    try
                    {
                        fault = ReadHttpReply(response);
                    }
                    catch (XmlException)
                    {
                        fault = null;
                    }
                }
                if (fault != null && fault.IsFault) throw fault.FaultToException();
                throw;
            }
        }

        private static SoapEnvelope ReadHttpReply(HttpWebResponse response)
        {
            var buffer = new MemoryStream();
            using (Stream body = response.GetResponseStream())
            {
                body.CopyTo(buffer);
            }
            if (buffer.Length == 0) return null;
            return SoapEnvelope.FromBytes(buffer.GetBuffer(), (int)buffer.Length);
        }

        private static SoapEnvelope SendTcp(SoapEnvelope envelope, Uri to)
        {
            if (to.Port <= 0) throw new ArgumentException("A soap.tcp address needs a port: " + to, "to");
            using (var client = new TcpClient { ReceiveTimeout = 100000, SendTimeout = 100000 })
            {
                if (IsThisMachine(to.Host))
                    client.Connect(IPAddress.Loopback, to.Port);
                else
                    client.Connect(to.Host, to.Port);
                NetworkStream stream = client.GetStream();
                WriteFrame(stream, envelope.ToBytes());
                byte[] reply = ReadFrame(stream);
                if (reply == null) throw new IOException("The connection to " + to + " closed without a reply.");
                return reply.Length == 0 ? null : SoapEnvelope.FromBytes(reply, reply.Length);
            }
        }

        internal static bool IsThisMachine(string host)
        {
            return string.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase) ||
                   string.Equals(host, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase);
        }

        internal static void WriteFrame(Stream stream, byte[] data)
        {
            var frame = new byte[4 + data.Length];
            frame[0] = (byte)(data.Length >> 24);
            frame[1] = (byte)(data.Length >> 16);
            frame[2] = (byte)(data.Length >> 8);
            frame[3] = (byte)data.Length;
            Buffer.BlockCopy(data, 0, frame, 4, data.Length);
            stream.Write(frame, 0, frame.Length);
            stream.Flush();
        }

        /// <summary>Reads one frame; null when the stream ends before a new frame starts.</summary>
        internal static byte[] ReadFrame(Stream stream)
        {
            var head = new byte[4];
            int got = ReadFully(stream, head);
            if (got == 0) return null;
            if (got < 4) throw new IOException("Incomplete frame header.");
            int length = (head[0] << 24) | (head[1] << 16) | (head[2] << 8) | head[3];
            if (length < 0) throw new IOException("Invalid frame length.");
            var data = new byte[length];
            if (ReadFully(stream, data) < length) throw new IOException("Incomplete frame.");
            return data;
        }

        private static int ReadFully(Stream stream, byte[] buffer)
        {
            int total = 0;
            while (total < buffer.Length)
            {
                int read = stream.Read(buffer, total, buffer.Length - total);
                if (read == 0) break;
                total += read;
            }
            return total;
        }
    }
}

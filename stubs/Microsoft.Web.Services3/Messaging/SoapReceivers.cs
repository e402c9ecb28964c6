// Stands in for WSE 3.0 (Microsoft.Web.Services3): SoapReceivers, the process-wide table of
// addresses this process listens on, and the listeners behind it (see Transport.cs for the
// wire format).
//
// Use on a server: SoapReceivers.Add(new EndpointReference(new Uri("soap.tcp://localhost:5000/TMServer")), service)
// or with an http://localhost:8080/TEAMserver/WebService/SoapService.ashx address, where
// service derives from SoapService (answers requests) or SoapReceiver (one-way messages).
// Addresses on the same scheme and port share one listener, which picks the receiver by path
// (case-insensitive). Listening is on loopback only, whatever host the address names:
// soap.tcp on 127.0.0.1 (a port in use throws SocketException), http through HttpListener on
// the prefixes http://localhost:port/ and http://127.0.0.1:port/. https is not listened on.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Xml;
using Microsoft.Web.Services3.Addressing;
using Action = Microsoft.Web.Services3.Addressing.Action;

namespace Microsoft.Web.Services3.Messaging
{
    /// <summary>
    /// Keeps one table of receivers keyed "scheme:port/path" (the path trimmed of slashes and
    /// lower-cased) and one table of listeners keyed "scheme:port", both behind a lock, so Remove
    /// stops a listener only when no receiver key starts with its "scheme:port/". Each listener
    /// passes every received message to Handle. Handle parses the message, asks the listener's
    /// pathOf for the path, finds the receiver and calls Dispatch; bad XML, an unreadable header or
    /// an unknown path each become a fault envelope. The TCP listener answers each frame on a
    /// connection, with an empty frame when there is no reply. The HTTP listener answers 202 with
    /// no body, 500 for a fault and 200 otherwise.
    /// </summary>
    public static class SoapReceivers
    {
        private static readonly object Sync = new object();
        private static readonly Dictionary<string, SoapReceiver> Receivers = new Dictionary<string, SoapReceiver>();
        private static readonly Dictionary<string, Listener> Listeners = new Dictionary<string, Listener>();

        /// <summary>Registers receiver on endpoint and starts listening on its port if nothing of
        /// this process listens there yet.</summary>
        public static void Add(EndpointReference endpoint, SoapReceiver receiver)
        {
            if (endpoint == null) throw new ArgumentNullException("endpoint");
            if (receiver == null) throw new ArgumentNullException("receiver");
            Uri address = endpoint.Address;
            lock (Sync)
            {
                string key = ReceiverKey(address);
                if (Receivers.ContainsKey(key)) throw new ArgumentException("A receiver is already registered at " + address, "endpoint");
                string listenerKey = ListenerKey(address);
                if (!Listeners.ContainsKey(listenerKey))
                {
                    Listener listener;
                    if (address.Scheme == "soap.tcp") listener = new TcpSoapListener(address.Port);
                    else if (address.Scheme == Uri.UriSchemeHttp) listener = new HttpSoapListener(address.Port);
                    else throw new NotSupportedException("Cannot listen on " + address.Scheme);
                    Listeners.Add(listenerKey, listener);
                }
                Receivers.Add(key, receiver);
            }
        }

        public static bool Contains(EndpointReference endpoint)
        {
            if (endpoint == null) throw new ArgumentNullException("endpoint");
            lock (Sync)
            {
                return Receivers.ContainsKey(ReceiverKey(endpoint.Address));
            }
        }

        /// <summary>Unregisters endpoint; the listener on its port stops when no receiver is left there.</summary>
        public static void Remove(EndpointReference endpoint)
        {
            if (endpoint == null) throw new ArgumentNullException("endpoint");
            Uri address = endpoint.Address;
            lock (Sync)
            {
                if (!Receivers.Remove(ReceiverKey(address))) return;
                string listenerKey = ListenerKey(address);
                foreach (string key in Receivers.Keys)
                    if (key.StartsWith(listenerKey + "/", StringComparison.Ordinal)) return;
                Listener listener;
                if (Listeners.TryGetValue(listenerKey, out listener))
                {
                    Listeners.Remove(listenerKey);
                    listener.Stop();
                }
            }
        }

        internal static SoapReceiver Find(string scheme, int port, string path)
        {
            lock (Sync)
            {
                SoapReceiver receiver;
                return Receivers.TryGetValue(scheme + ":" + port + "/" + NormalPath(path), out receiver) ? receiver : null;
            }
        }

        private static string ListenerKey(Uri address)
        {
            if (address.Port <= 0) throw new ArgumentException("The address needs a port: " + address);
            return address.Scheme + ":" + address.Port;
        }

        private static string ReceiverKey(Uri address)
        {
            return ListenerKey(address) + "/" + NormalPath(address.AbsolutePath);
        }

        private static string NormalPath(string path)
        {
            return (path ?? string.Empty).Trim('/').ToLowerInvariant();
        }

        /// <summary>Parses a received message and hands it to the receiver at its path; returns
        /// the reply (null for none) or a fault.</summary>
        internal static SoapEnvelope Handle(string scheme, int port, byte[] data, int count, Func<SoapEnvelope, string> pathOf)
        {
            SoapEnvelope message;
            try
            {
                message = SoapEnvelope.FromBytes(data, count);
            }
            catch (XmlException error)
            {
                return SoapEnvelope.CreateFault(new InvalidOperationException("The message is not well-formed XML: " + error.Message));
            }
            string path;
            try
            {
                path = pathOf(message);
            }
            catch (Exception error)
            {
                return SoapEnvelope.CreateFault(new InvalidOperationException("The message header cannot be read: " + error.Message));
            }
            SoapReceiver receiver = path == null ? null : Find(scheme, port, path);
            if (receiver == null)
                return SoapEnvelope.CreateFault(new InvalidOperationException("No receiver is registered at " + scheme + " port " + port + " path " + path + "."));
            return receiver.Dispatch(message);
        }

        private abstract class Listener
        {
            internal abstract void Stop();
        }

        private sealed class TcpSoapListener : Listener
        {
            private readonly TcpListener _listener;
            private readonly int _port;

            internal TcpSoapListener(int port)
            {
                _port = port;
                _listener = new TcpListener(IPAddress.Loopback, port);
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                    _listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
                _listener.Start();
                _listener.BeginAcceptTcpClient(Accepted, null);
            }

            internal override void Stop()
            {
                _listener.Stop();
            }

            private void Accepted(IAsyncResult result)
            {
                TcpClient client;
                try
                {
                    client = _listener.EndAcceptTcpClient(result);
                    _listener.BeginAcceptTcpClient(Accepted, null);
                }
                catch (Exception)
                {
                    return; // stopped
                }
                Serve(client);
            }

            private void Serve(TcpClient client)
            {
                using (client)
                {
                    try
                    {
                        NetworkStream stream = client.GetStream();
                        byte[] frame;
                        while ((frame = Transport.ReadFrame(stream)) != null)
                        {
                            SoapEnvelope reply = Handle("soap.tcp", _port, frame, frame.Length,
                                m => m.Context.Addressing.To == null ? null : m.Context.Addressing.To.AbsolutePath);
                            Transport.WriteFrame(stream, reply == null ? new byte[0] : reply.ToBytes());
                        }
                    }
                    catch (Exception)
                    {
                        // the connection broke or was closed; nothing to answer
                    }
                }
            }
        }

        private sealed class HttpSoapListener : Listener
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly int _port;

            internal HttpSoapListener(int port)
            {
                _port = port;
                _listener.Prefixes.Add("http://localhost:" + port + "/");
                _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
                try
                {
                    _listener.Start();
                }
                catch
                {
                    _listener.Close();
                    throw;
                }
                _listener.BeginGetContext(Accepted, null);
            }

            internal override void Stop()
            {
                _listener.Close();
            }

            private void Accepted(IAsyncResult result)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.EndGetContext(result);
                }
                catch (Exception)
                {
                    if (!_listener.IsListening) return; // stopped
                    context = null;
                }
                try
                {
                    _listener.BeginGetContext(Accepted, null);
                }
                catch (Exception)
                {
                    // stopped meanwhile
                }
                if (context != null) Serve(context);
            }

            private void Serve(HttpListenerContext context)
            {
                try
                {
                    var buffer = new MemoryStream();
                    context.Request.InputStream.CopyTo(buffer);
                    string soapAction = context.Request.Headers["SOAPAction"];
                    Uri url = context.Request.Url;
                    SoapEnvelope reply = Handle("http", _port, buffer.GetBuffer(), (int)buffer.Length, m =>
                    {
                        if (m.Context.Addressing.Action == null && !string.IsNullOrEmpty(soapAction) && soapAction.Trim('"').Length > 0)
                            m.Context.Addressing.Action = new Action(soapAction.Trim('"'));
                        if (m.Context.Addressing.To == null) m.Context.Addressing.To = url;
                        return url.AbsolutePath;
                    });
                    HttpListenerResponse response = context.Response;
                    if (reply == null)
                    {
                        response.StatusCode = (int)HttpStatusCode.Accepted;
                        response.ContentLength64 = 0;
                    }
                    else
                    {
                        byte[] data = reply.ToBytes();
                        response.StatusCode = (int)(reply.IsFault ? HttpStatusCode.InternalServerError : HttpStatusCode.OK);
                        response.ContentType = "text/xml; charset=utf-8";
                        response.ContentLength64 = data.Length;
                        response.OutputStream.Write(data, 0, data.Length);
                    }
                    response.Close();
                }
                catch (Exception)
                {
                    try
                    {
                        context.Response.Abort();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }
    }
}

// Stands in for the TM server (TEAMserver): its SOAP service at <base>/WebService/SoapService.ashx,
// over HTTP and over soap.tcp, answering every action SoapProxy (TMServerEnabler) sends
// (http://www.dranoto.com/schema/TMServer/<IService method>) from the shared Engine, for requests
// whose security context token the token issuer issued and that has not expired. When a request
// carries SoapProxy's TMServer/EventReceiverUrl header, the engine's progress goes to that address
// as one-way TMLogicRemoteEventArgs messages (Progress with the percentage), and a Completed
// message follows the call. SoapHost registers the token issuer and the service with SoapReceivers.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Xml;
using Dranoto.TMServer.Base;
using Dranoto.TMServer.Design;
using Microsoft.Web.Services3;
using Microsoft.Web.Services3.Addressing;
using Microsoft.Web.Services3.Messaging;
using Microsoft.Web.Services3.Security.Tokens;
using Action = Microsoft.Web.Services3.Addressing.Action;

namespace TMServer
{
    /// <summary>The SOAP service: one action per IService method, called on the engine by reflection.</summary>
    public sealed class TMServerSoapService : SoapService
    {
        public const string ActionNamespace = "http://www.dranoto.com/schema/TMServer/";

        private readonly Engine engine;
        private readonly TokenStore tokens;

        public TMServerSoapService(Engine engine, TokenStore tokens)
        {
            if (engine == null) throw new ArgumentNullException("engine");
            if (tokens == null) throw new ArgumentNullException("tokens");
            this.engine = engine;
            this.tokens = tokens;
        }

        /// <summary>The last segment of the request's action: the method name.</summary>
        internal static string ActionName(SoapEnvelope request)
        {
            Action action = request.Context.Addressing.Action;
            if (action == null || string.IsNullOrEmpty(action.Value))
            {
                throw new InvalidOperationException("The request names no action.");
            }
            return action.Value.Substring(action.Value.LastIndexOf('/') + 1);
        }

        protected override SoapEnvelope ReceiveRequest(SoapEnvelope request)
        {
            string name = ActionName(request);
            MethodInfo method = typeof(IService).GetMethod(name);
            if (method == null)
            {
                throw new InvalidOperationException("The TM server has no action '" + name + "'.");
            }
            CheckToken(request);

            // The calls with a ForceUpdate flag come without a body: they always fetch anew.
            ParameterInfo[] parameters = method.GetParameters();
            object[] arguments = new object[parameters.Length];
            if (parameters.Length == 1)
            {
                Type type = parameters[0].ParameterType;
                arguments[0] = type == typeof(bool) ? (object)true : request.GetBodyObject(type);
            }

            EventSender events = EventSender.For(request);
            object result;
            try
            {
                if (events != null)
                {
                    Engine.ProgressSink = events.Progress;
                }
                result = method.Invoke(engine, arguments);
            }
            catch (TargetInvocationException error)
            {
                ExceptionDispatchInfo.Capture(error.InnerException).Throw();
                throw;
            }
            finally
            {
                Engine.ProgressSink = null;
                if (events != null)
                {
                    events.Completed();
                }
            }

            SoapEnvelope reply = new SoapEnvelope();
            reply.Context.Addressing.Action = new Action(ActionNamespace + name + "Response");
            if (result != null)
            {
                reply.SetBodyObject(result);
            }
            return reply;
        }

        /// <summary>Passes when one of the request's tokens was issued here and has not expired.</summary>
        private void CheckToken(SoapEnvelope request)
        {
            bool expired = false;
            foreach (SecurityContextToken token in request.Context.Security.Tokens)
            {
                bool thisExpired;
                if (tokens.Find(token.Identifier, out thisExpired) != null)
                {
                    return;
                }
                expired |= thisExpired;
            }
            if (request.Context.Security.Tokens.Count == 0)
            {
                throw new UnauthorizedAccessException("The request carries no security context token.");
            }
            throw new UnauthorizedAccessException(expired
                ? "The security context token has expired."
                : "The security context token was not issued by this TM server.");
        }
    }

    /// <summary>
    /// Sends TMLogicRemoteEventArgs messages one way to a client's event receiver. A message that
    /// cannot be sent is reported on stderr and ends the sending for this call; the call goes on.
    /// </summary>
    internal sealed class EventSender : SoapClient
    {
        private bool failed;

        private EventSender(Uri receiver) : base(new EndpointReference(receiver))
        {
        }

        /// <summary>A sender to the request's TMServer/EventReceiverUrl header, or null when it has none.</summary>
        internal static EventSender For(SoapEnvelope request)
        {
            XmlElement header = request.Header;
            if (header == null)
            {
                return null;
            }
            foreach (XmlNode node in header.ChildNodes)
            {
                if (node.NodeType == XmlNodeType.Element && node.LocalName == "TMServer" && node.NamespaceURI.Length == 0)
                {
                    XmlNode url = node.SelectSingleNode("EventReceiverUrl");
                    Uri receiver;
                    if (url != null && Uri.TryCreate(url.InnerText.Trim(), UriKind.Absolute, out receiver))
                    {
                        return new EventSender(receiver);
                    }
                }
            }
            return null;
        }

        internal void Progress(short percent)
        {
            Send(TMLogicRemoteEventArgs.TMLogicEventType.Progress, percent.ToString(CultureInfo.InvariantCulture));
        }

        internal void Completed()
        {
            Send(TMLogicRemoteEventArgs.TMLogicEventType.Completed, "");
        }

        private void Send(TMLogicRemoteEventArgs.TMLogicEventType type, string value)
        {
            if (failed)
            {
                return;
            }
            try
            {
                SoapEnvelope envelope = new SoapEnvelope();
                envelope.Context.Addressing.Action = new Action(TMServerSoapService.ActionNamespace + type);
                envelope.SetBodyObject(new TMLogicRemoteEventArgs(type, value));
                SendOneWay(type.ToString(), envelope);
            }
            catch (Exception error)
            {
                failed = true;
                Console.Error.WriteLine("TM server stand-in: no events to " + Destination + " for this call: " + error.Message);
            }
        }
    }

    /// <summary>Registers the token issuer (HTTP) and the SOAP service (HTTP and soap.tcp) with SoapReceivers.</summary>
    public sealed class SoapHost
    {
        private readonly List<EndpointReference> registered = new List<EndpointReference>();

        private SoapHost()
        {
            Addresses = new List<string>();
        }

        /// <summary>What the host listens on, one line each.</summary>
        public List<string> Addresses { get; private set; }

        /// <summary>
        /// Listens at http://localhost:HttpPort/BasePath/WebService/TokenIssuer.ashx and
        /// .../SoapService.ashx, and at soap.tcp://localhost:SoapTcpPort/BasePath/WebService/SoapService.ashx
        /// (loopback only). The ports must be set (not 0).
        /// </summary>
        public static SoapHost Start(Settings settings, Engine engine)
        {
            if (settings == null) throw new ArgumentNullException("settings");
            TokenStore tokens = new TokenStore();
            TMServerSoapService service = new TMServerSoapService(engine, tokens);
            string http = "http://localhost:" + settings.HttpPort.ToString(CultureInfo.InvariantCulture) + settings.BasePath + "/WebService/";
            string soapTcp = "soap.tcp://localhost:" + settings.SoapTcpPort.ToString(CultureInfo.InvariantCulture) + settings.BasePath + "/WebService/";
            SoapHost host = new SoapHost();
            try
            {
                host.Add(http + "TokenIssuer.ashx", new TokenIssuer(settings, tokens));
                host.Add(http + "SoapService.ashx", service);
                host.Add(soapTcp + "SoapService.ashx", service);
            }
            catch
            {
                host.Stop();
                throw;
            }
            return host;
        }

        public void Stop()
        {
            foreach (EndpointReference endpoint in registered)
            {
                SoapReceivers.Remove(endpoint);
            }
            registered.Clear();
        }

        private void Add(string address, SoapReceiver receiver)
        {
            EndpointReference endpoint = new EndpointReference(new Uri(address));
            SoapReceivers.Add(endpoint, receiver);
            registered.Add(endpoint);
            Addresses.Add(address);
        }
    }
}

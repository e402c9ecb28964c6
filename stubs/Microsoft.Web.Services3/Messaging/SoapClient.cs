// Stands in for WSE 3.0 (Microsoft.Web.Services3): SoapClient, which sends an envelope to its
// Destination and returns the reply envelope, over HTTP(S) POST or soap.tcp (see Transport.cs).
using System;
using System.Threading.Tasks;
using Microsoft.Web.Services3.Addressing;
using Action = Microsoft.Web.Services3.Addressing.Action;

namespace Microsoft.Web.Services3.Messaging
{
    /// <summary>Base of a client that talks SOAP to Destination. Before a message is sent, its
    /// context is written into its header: wsa:Action (the envelope's Context.Addressing.Action,
    /// or methodName when none is set), wsa:To (Destination) and the wsse:Security header.
    /// A soap:Fault in the reply is thrown as System.Web.Services.Protocols.SoapException.</summary>
    public class SoapClient
    {
        public SoapClient()
        {
        }

        public SoapClient(EndpointReference destination)
        {
            Destination = destination;
        }

        public EndpointReference Destination { get; set; }

        protected SoapEnvelope SendRequestResponse(string methodName, SoapEnvelope envelope)
        {
            SoapEnvelope reply = Transport.Send(Prepare(methodName, envelope), Destination.Address);
            if (reply == null)
                throw new InvalidOperationException("No reply came back from " + Destination.Address + " for " + methodName + ".");
            return reply;
        }

        /// <summary>Sends on a pool thread; callback gets an IAsyncResult whose AsyncState is state.
        /// Pass it to EndSendRequestResponse for the reply (or the exception the send ended with).</summary>
        protected IAsyncResult BeginSendRequestResponse(string methodName, SoapEnvelope envelope, AsyncCallback callback, object state)
        {
            Uri destination = DestinationAddress();
            SoapEnvelope message = Prepare(methodName, envelope);
            Task<SoapEnvelope> task = Task.Factory.StartNew(s =>
            {
                SoapEnvelope reply = Transport.Send(message, destination);
                if (reply == null)
                    throw new InvalidOperationException("No reply came back from " + destination + " for " + methodName + ".");
                return reply;
            }, state);
            if (callback != null) task.ContinueWith(t => callback(t), TaskContinuationOptions.ExecuteSynchronously);
            return task;
        }

        protected SoapEnvelope EndSendRequestResponse(IAsyncResult result)
        {
            var task = result as Task<SoapEnvelope>;
            if (task == null) throw new ArgumentException("The IAsyncResult did not come from BeginSendRequestResponse.", "result");
            return task.GetAwaiter().GetResult();
        }

        /// <summary>Sends a one-way message (e.g. an event notification) and returns once the
        /// receiver has handled it; a fault from the receiver is thrown as SoapException.</summary>
        protected void SendOneWay(string methodName, SoapEnvelope envelope)
        {
            Transport.Send(Prepare(methodName, envelope), Destination.Address);
        }

        private SoapEnvelope Prepare(string methodName, SoapEnvelope envelope)
        {
            if (envelope == null) throw new ArgumentNullException("envelope");
            Uri destination = DestinationAddress();
            if (envelope.Context.Addressing.Action == null && !string.IsNullOrEmpty(methodName))
                envelope.Context.Addressing.Action = new Action(methodName);
            envelope.WriteContext(destination);
            return envelope;
        }

        private Uri DestinationAddress()
        {
            if (Destination == null) throw new InvalidOperationException("SoapClient.Destination is not set.");
            return Destination.Address;
        }
    }
}

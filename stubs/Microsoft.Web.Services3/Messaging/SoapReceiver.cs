// Stands in for WSE 3.0 (Microsoft.Web.Services3): SoapReceiver (a listener's handler for
// one-way messages) and SoapService (a handler that answers each request with a reply envelope),
// registered on an address with SoapReceivers.Add.
using System;

namespace Microsoft.Web.Services3.Messaging
{
    /// <summary>Handles the messages sent to the address it is registered on (SoapReceivers.Add).
    /// The sender gets an empty acknowledgement once Receive returns, or a fault when it throws.
    /// Receive may be called on several threads at once.</summary>
    public abstract class SoapReceiver
    {
        protected abstract void Receive(SoapEnvelope envelope);

        /// <summary>Returns the reply to send back, or null for none.</summary>
        internal virtual SoapEnvelope ProcessMessage(SoapEnvelope message)
        {
            Receive(message);
            return null;
        }

        /// <summary>ProcessMessage with any exception turned into a fault envelope; the result
        /// (if any) has its context written into its header, ready to go on the wire.</summary>
        internal SoapEnvelope Dispatch(SoapEnvelope message)
        {
            SoapEnvelope reply;
            try
            {
                reply = ProcessMessage(message);
            }
            catch (Exception error)
            {
                reply = SoapEnvelope.CreateFault(error);
            }
            if (reply != null) reply.WriteContext(null);
            return reply;
        }
    }

    /// <summary>A receiver that answers: ReceiveRequest returns the reply envelope (build it with
    /// new SoapEnvelope() and SetBodyObject). An exception thrown by ReceiveRequest goes back to
    /// the client as a soap:Fault with the exception's message, and the client throws it as a
    /// SoapException. The request's Context.Addressing.Action and Context.Security.Tokens
    /// (identifier and LifeTime.Expires) are read from its header.</summary>
    public abstract class SoapService : SoapReceiver
    {
        protected abstract SoapEnvelope ReceiveRequest(SoapEnvelope request);

        protected sealed override void Receive(SoapEnvelope envelope)
        {
            ReceiveRequest(envelope);
        }

        internal override SoapEnvelope ProcessMessage(SoapEnvelope message)
        {
            SoapEnvelope reply = ReceiveRequest(message);
            if (reply == null) throw new InvalidOperationException("The service gave no reply.");
            return reply;
        }
    }
}

// Stands in for the TM server (TEAMserver): the HTTP and soap.tcp listeners of Server (token issuer,
// SOAP service and its events), started and stopped with the remoting listener.
namespace TMServer
{
    public sealed partial class Server
    {
        private SoapHost soapHost;

        partial void StartOtherHosts()
        {
            ResolvePort(Settings.HttpPortKey);
            ResolvePort(Settings.SoapTcpPortKey);
            soapHost = SoapHost.Start(Settings, Engine);
            Addresses.AddRange(soapHost.Addresses);
        }

        partial void StopOtherHosts()
        {
            if (soapHost != null)
            {
                soapHost.Stop();
                soapHost = null;
            }
        }
    }
}

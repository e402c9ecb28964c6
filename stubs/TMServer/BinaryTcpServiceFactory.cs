// Stands in for the TM server (TEAMserver): the .NET Remoting factory that tcp:// clients
// (BinaryTcpProxy) ask for at tcp://<host>:<port>/TMServer/BinaryTcpServiceFactory.
using System;
using Dranoto.TMServer.Design;

namespace TMServer
{
    public class BinaryTcpServiceFactory : MarshalByRefObject, IBinaryTcpServiceFactory
    {
        /// <summary>The object URI under the channel; the client appends "/BinaryTcpServiceFactory" to tcp://host:port/TMServer.</summary>
        public const string ObjectUri = "TMServer/BinaryTcpServiceFactory";

        private readonly Settings settings;
        private readonly Engine engine;

        public BinaryTcpServiceFactory(Settings settings, Engine engine)
        {
            this.settings = settings;
            this.engine = engine;
        }

        /// <summary>The shared engine for a user of the settings; other credentials are refused.</summary>
        public IService CreateRemoteInstance(string username, string password)
        {
            if (!settings.CheckUser(username, password))
            {
                throw new UnauthorizedAccessException("The user name or password is not valid for this TM server.");
            }
            return engine;
        }

        /// <summary>Lives as long as the server: no lease.</summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}

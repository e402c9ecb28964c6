// Stands in for the TM server (TEAMserver): starts and stops the stand-in's listeners around one
// shared Engine. Program uses it, and so can tests (in-process, on free ports).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;

namespace TMServer
{
    public sealed class Server
    {
        private const string ChannelName = "TMServerStandInChannel";
        private static readonly object gate = new object();
        private static Server current;

        private TcpChannel channel;
        private BinaryTcpServiceFactory factory;
        private SoapHost soapHost;

        private Server(Settings settings)
        {
            Settings = settings;
            Engine = new Engine(settings);
            Addresses = new List<string>();
        }

        public Settings Settings { get; private set; }

        /// <summary>The one engine behind every listener.</summary>
        public Engine Engine { get; private set; }

        /// <summary>What the server listens on, one line each, for Program to print.</summary>
        public List<string> Addresses { get; private set; }

        /// <summary>tcp://127.0.0.1:port/TMServer: the address a tcp:// client (BinaryTcpProxy) is given.</summary>
        public string RemotingUrl
        {
            get { return "tcp://" + Settings.Host + ":" + Settings.RemotingPort + "/TMServer"; }
        }

        /// <summary>
        /// Starts the listeners on loopback. A port setting of 0 is replaced (in the settings too) by a
        /// free port. One server per process at a time: the remoting object URI is process-wide.
        /// </summary>
        public static Server Start(Settings settings)
        {
            if (settings == null) throw new ArgumentNullException("settings");
            lock (gate)
            {
                if (current != null)
                {
                    throw new InvalidOperationException("A TM server stand-in is already running in this process.");
                }
                Server server = new Server(settings);
                try
                {
                    server.StartRemoting();
                    server.StartSoap();
                }
                catch
                {
                    server.StopAll();
                    throw;
                }
                current = server;
                return server;
            }
        }

        public void Stop()
        {
            lock (gate)
            {
                StopAll();
                if (current == this)
                {
                    current = null;
                }
            }
        }

        /// <summary>A port that is free on loopback right now.</summary>
        public static int FreePort()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>Replaces a port setting of 0 by a free port and returns the port.</summary>
        public int ResolvePort(string key)
        {
            if (Settings.GetInt(key) == 0)
            {
                Settings.Set(key, FreePort().ToString(System.Globalization.CultureInfo.InvariantCulture));
            }
            return Settings.GetInt(key);
        }

        /// <summary>The HTTP and soap.tcp listeners: token issuer, SOAP service and its events.</summary>
        private void StartSoap()
        {
            ResolvePort(Settings.HttpPortKey);
            ResolvePort(Settings.SoapTcpPortKey);
            soapHost = SoapHost.Start(Settings, Engine);
            Addresses.AddRange(soapHost.Addresses);
        }

        private void StartRemoting()
        {
            int port = ResolvePort(Settings.RemotingPortKey);
            IDictionary properties = new Hashtable();
            properties["name"] = ChannelName;
            properties["port"] = port;
            properties["bindTo"] = Settings.Host;
            properties["machineName"] = Settings.Host;
            channel = new TcpChannel(properties, null, null);
            ChannelServices.RegisterChannel(channel, false);
            factory = new BinaryTcpServiceFactory(Settings, Engine);
            RemotingServices.Marshal(factory, BinaryTcpServiceFactory.ObjectUri, typeof(BinaryTcpServiceFactory));
            Addresses.Add(RemotingUrl + "/BinaryTcpServiceFactory (.NET Remoting)");
        }

        private void StopAll()
        {
            if (soapHost != null)
            {
                soapHost.Stop();
                soapHost = null;
            }
            if (factory != null)
            {
                RemotingServices.Disconnect(factory);
                RemotingServices.Disconnect(Engine);
                factory = null;
            }
            if (channel != null)
            {
                channel.StopListening(null);
                ChannelServices.UnregisterChannel(channel);
                channel = null;
            }
        }
    }
}

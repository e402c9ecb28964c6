// Stands in for the TM server (TEAMserver): the console program. It reads the settings, starts the
// listeners on loopback, prints them, and runs until Ctrl+C. It does not read stdin, so it keeps running in the background (mono TMServer.exe &).
using System;
using System.Threading;

namespace TMServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            Settings settings;
            try
            {
                settings = Settings.Load(args);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex.Message);
                return 2;
            }
            ManualResetEvent stop = new ManualResetEvent(false);
            Console.CancelKeyPress += delegate(object sender, ConsoleCancelEventArgs e)
            {
                e.Cancel = true;
                stop.Set();
            };
            Server server = Server.Start(settings);
            Console.WriteLine("TM server stand-in (TEAMserver) listening on:");
            foreach (string address in server.Addresses)
            {
                Console.WriteLine("  " + address);
            }
            Console.Out.Flush();
            stop.WaitOne();
            server.Stop();
            Console.WriteLine("TM server stand-in stopped.");
            return 0;
        }
    }
}

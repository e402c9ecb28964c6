// Stand-in for the Systran SOAP 5.2 translation service: the console program that starts it.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Threading;

namespace SystranServer
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            // App.config's appSettings first, then key=value arguments over them.
            var settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (string key in ConfigurationManager.AppSettings)
                settings[key] = ConfigurationManager.AppSettings[key];
            foreach (string arg in args)
            {
                int eq = arg.IndexOf('=');
                if (eq <= 0)
                {
                    Console.Error.WriteLine("usage: SystranServer.exe [port=N] [users=user:password;..] [lps=en_fr,..] [profiles=id:name:description|..] [words.LP=word=translation;..]");
                    return 2;
                }
                settings[arg.Substring(0, eq)] = arg.Substring(eq + 1);
            }
            var service = new SystranService(settings);
            service.Start();
            Console.WriteLine("Systran stand-in listening on {0} (stop with Ctrl+C)", service.Url);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}

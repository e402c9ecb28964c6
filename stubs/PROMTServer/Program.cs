// Stand-in for the PROMT XLIFF translation web service: the console program that starts it.
using System;
using System.IO;

namespace PROMTServer
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            int port;
            if (args.Length < 1 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: PROMTServer.exe PORT [SETTINGS-FILE]");
                return 2;
            }
            string settingsPath = args.Length > 1 ? args[1] : TranslatorService.DefaultSettingsPath;
            TranslatorService service = new TranslatorService(port, Settings.Load(settingsPath));
            service.Start();
            Console.WriteLine("PROMT stand-in listening on http://localhost:{0}/ (settings {1}); Ctrl+C stops it.", port, Path.GetFullPath(settingsPath));
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            return 0;
        }
    }
}

using System;
using System.Linq;
using Dranoto.DejaVuX2.MachineTranslation;

namespace Examples {
    /// <summary>
    /// systran URL USER PASSWORD TEXT [SOURCE TARGET]: creates the Systran plug-in as the CAT tool does,
    /// asks the service what it offers and translates TEXT (with the first language pair, or SOURCE_TARGET,
    /// and the first profile).
    /// </summary>
    internal static class SystranCommand {
        public static int Run(string[] args) {
            if (args.Length != 4 && args.Length != 6) {
                Console.Error.WriteLine("usage: Examples.exe systran URL USER PASSWORD TEXT [SOURCE TARGET]");
                return 2;
            }
            // The CAT tool creates the COM class by its ProgId and talks to it through ISystran.
            ISystran systran = new Systran();
            systran.Url = args[0];
            systran.Username = args[1];
            systran.Password = args[2];

            bool available = systran.IsServiceAvailable();
            Console.WriteLine("IsServiceAvailable: {0}", available);
            if (!available)
                return Fail(systran);
            string[] pairs = systran.GetLanguagePairs();
            Console.WriteLine("Language pairs: {0}", string.Join(", ", pairs));
            Profile[] profiles = systran.GetProfiles();
            Console.WriteLine("Profiles: {0}", string.Join(", ", profiles.Select(p => p.id + " " + p.name)));

            string lp = args.Length == 6 ? args[4] + "_" + args[5] : pairs.FirstOrDefault() ?? "";
            string profile = profiles.Length > 0 ? profiles[0].id : "";
            string translation = systran.Translate(lp, args[3], profile);
            if (translation == null)
                return Fail(systran);
            Console.WriteLine("Translation ({0}, profile {1}): {2}", lp, profile, translation);
            return 0;
        }

        private static int Fail(ISystran systran) {
            Console.WriteLine("Error: {0}", systran.Error);
            Console.WriteLine("ErrNo: {0}", systran.ErrNo);
            return 1;
        }
    }
}

using System;
using System.IO;
using System.Linq;
using Dranoto.DejaVuX2.MachineTranslation;

namespace Examples {
    /// <summary>
    /// promt URL XLIFF-FILE [DIRECTION-ID]: creates the PROMT plug-in as the CAT tool does, asks the service
    /// for its directions and the templates of one direction (the first, or DIRECTION-ID), and translates
    /// the XLIFF file with that direction and its first template.
    /// </summary>
    internal static class PromtCommand {
        public static int Run(string[] args) {
            if (args.Length != 2 && args.Length != 3) {
                Console.Error.WriteLine("usage: Examples.exe promt URL XLIFF-FILE [DIRECTION-ID]");
                return 2;
            }
            // The CAT tool creates the COM class by its ProgId and talks to it through IPROMT.
            IPROMT promt = new PROMT();
            promt.Url = args[0];

            bool available = promt.IsServiceAvailable();
            Console.WriteLine("IsServiceAvailable: {0}", available);
            if (!available)
                return 1;
            Direction[] directions = promt.GetLanguageDirections();
            Console.WriteLine("Directions: {0}", string.Join(", ", directions.Select(d => d.id + " " + d.name)));
            if (directions.Length == 0)
                return 1;

            int dirId = args.Length == 3 ? int.Parse(args[2]) : directions[0].id;
            string[] templates = promt.GetTemplates(dirId);
            Console.WriteLine("Templates of direction {0}: {1}", dirId, string.Join(", ", templates));

            string template = templates.FirstOrDefault() ?? "";
            string translation = promt.Translate(dirId, template, File.ReadAllText(args[1]));
            if (translation == null) {
                Console.WriteLine("Translation failed (null).");
                return 1;
            }
            Console.WriteLine("Translation (direction {0}, template {1}):", dirId, template);
            Console.WriteLine(translation);
            return 0;
        }
    }
}

using System;
using System.Linq;

namespace Examples {
    /// <summary>
    /// Does the host's or caller's part for each library and plug-in: one subcommand each.
    /// </summary>
    internal static class Program {
        private static int Main(string[] args) {
            string[] rest = args.Skip(1).ToArray();
            switch (args.Length > 0 ? args[0] : "") {
                case "validate":
                    return ValidateCommand.Run(rest);
                case "systran":
                    return SystranCommand.Run(rest);
                case "tm":
                    return TmCommand.Run(rest);
                case "promt":
                    return PromtCommand.Run(rest);
                default:
                    Console.Error.WriteLine("usage: Examples.exe validate|tm|promt|systran ...");
                    return 2;
            }
        }
    }
}

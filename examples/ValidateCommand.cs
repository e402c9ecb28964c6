/*
 * Checks one input against a named pattern through InputValidator.Validate and reports the outcome
 * both as text and as the exit code.
 */
using System;
using Zendaren.Components.Security;

namespace Examples {
    /// <summary>validate INPUT [phone|ssn|strictssn|zip|name]: InputValidator.Validate with one of its patterns.</summary>
    internal static class ValidateCommand {
        public static int Run(string[] args) {
            if (args.Length < 2) {
                Console.Error.WriteLine("usage: Examples.exe validate INPUT phone|ssn|strictssn|zip|name");
                return 2;
            }
            string pattern;
            // Any word besides the four listed, including "name" or a misspelling, selects the
            // name pattern.
            switch (args[1]) {
                case "phone": pattern = InputValidator.USPhonePattern; break;
                case "ssn": pattern = InputValidator.USSsnPattern; break;
                case "strictssn": pattern = InputValidator.StrictUSSsnPattern; break;
                case "zip": pattern = InputValidator.USZipCodePattern; break;
                default: pattern = InputValidator.UnlimitedLengthNamePattern; break;
            }
            bool valid = InputValidator.Validate(args[0], pattern);
            Console.WriteLine("{0} ({1}): {2}", args[0], args[1], valid ? "valid" : "not valid");
            // Exit codes are 0 for valid, 1 for not valid and 2 for a usage error; arguments after
            // the second are ignored.
            return valid ? 0 : 1;
        }
    }
}

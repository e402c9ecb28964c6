/*
 * Checks whole strings against anchored regular expressions for US phone numbers, SSNs, ZIP codes
 * and names, through one static Validate call.
 */
using System.Text.RegularExpressions;

namespace Zendaren.Components.Security {
    public abstract class InputValidator {
        /// <summary>
        /// Matches "(555) 123-4567" plus an optional extension of 1 to 7 digits after x, X or Ext;
        /// the tabs and (?# ) notes only work because Validate ignores pattern whitespace.
        /// </summary>
        public const string USPhonePattern = "\\A(?<AreaCode>\\(\\d{3}\\))\t\t(?# Area code named group )\\s?\t\t\t\t\t\t\t(?# Optional whitespace after area code )(?<Prefix>\\d{3})\t\t\t\t(?# Prefix named group )-(?<Suffix>\\d{4})\t\t\t\t(?# Suffix named group )(?<Extension>\\s?\t\t\t\t(?# Optional whitespace before extension )(?:x|X|Ext.?)\t\t\t\t\t(?# Optional extension prefixed by x X Ext Ext. )\\s?\\d{1,7})?\t\t\t\t\t(?# Space before extension number, 1-7 digits )\\z\t\t\t\t\t\t\t(?# End of string )";
        public const string USSsnPattern = @"\A\d{3}-\d{2}-\d{4}\z";
        /// <summary>
        /// Rejects SSNs whose area starts with 8 or 9 and any group made only of zeros, such as 000
        /// or 00.
        /// </summary>
        public const string StrictUSSsnPattern = "\\A([1-7]\\d{2}|       (?# 1-7 and any two digits )0(\\d[1-9]|         (?# 0 and then any digit and then 1-9 )[1-9]\\d))      (?# 0 and then 1-9 and then any digit )-([1-9]\\d|\\d[1-9])  (?# 1-9 and then any digit OR any digit and then 1-9 )-([1-9]\\d{3}|\\d[1-9]\\d{2}|\\d{2}[1-9]\\d|\\d{3}[1-9])\\z";
        public const string USZipCodePattern = @"\A(\d{5}-\d{4}|\d{5})\z";
        /// <summary>
        /// Meant to be joined as NameStartPattern + "48" + NameEndPattern, capping a name at 50
        /// characters; hyphens, apostrophes and periods cannot repeat back to back, nor can
        /// whitespace.
        /// </summary>
        public const string NameStartPattern = @"\A((\w(\w|(?<![\-.'])[\-'.]|(?<!\s)\s){0,";
        public const string NameEndPattern = "}\\w)                 (?# end with alphanumeric )|\\w)               (?# OR exactly one alphanumeric character )\\z                 (?# End of the string )";
        public const string UnlimitedLengthNamePattern = "\\A((\\w(\\w|(?<![\\-.'])[\\-'.]|(?<!\\s)\\s){0,}\\w)                 (?# end with alphanumeric )|\\w)               (?# OR exactly one alphanumeric character )\\z                 (?# End of the string )";
        public InputValidator() {
        }
        /// <summary>
        /// Compiles a new Regex on every call, so a null input throws ArgumentNullException.
        /// </summary>
        public static bool Validate(string input, string expression) {
            Regex r = new Regex(expression, (RegexOptions.Compiled | RegexOptions.IgnorePatternWhitespace));
            return (r.Match(input).Success);
        }
    }
}

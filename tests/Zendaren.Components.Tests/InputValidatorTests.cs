/*
 * InputValidator.Validate is checked against each pattern constant with matching and non-matching
 * inputs. A name pattern is also assembled from its start and end pieces with a maximum length
 * between them. Each case states only whether the whole input is accepted.
 */
using Xunit;
using Zendaren.Components.Security;

namespace Zendaren.Components.Tests {
    public class InputValidatorTests {
        [Theory]
        [InlineData("(555) 123-4567", InputValidator.USPhonePattern, true)]
        [InlineData("(555)123-4567 x42", InputValidator.USPhonePattern, true)]
        [InlineData("555 123-4567", InputValidator.USPhonePattern, false)]
        [InlineData("123-45-6789", InputValidator.USSsnPattern, true)]
        [InlineData("123-45-6789", InputValidator.StrictUSSsnPattern, true)]
        [InlineData("000-45-6789", InputValidator.StrictUSSsnPattern, false)]
        [InlineData("12345-6789", InputValidator.USZipCodePattern, true)]
        [InlineData("1234", InputValidator.USZipCodePattern, false)]
        [InlineData("Mary-Ann O'Neil", InputValidator.UnlimitedLengthNamePattern, true)]
        [InlineData("Mary--Ann", InputValidator.UnlimitedLengthNamePattern, false)]
        public void ValidateMatchesTheWholeInputAgainstEachPattern(string input, string pattern, bool expected) {
            // These cases show what each pattern accepts. An extension after the phone number
            // passes, but a number without parentheses fails. The strict SSN pattern rejects a 000
            // first group that the plain one accepts. A ZIP+4 code passes and four digits fail. A
            // doubled hyphen fails a name.
            Assert.Equal(expected, InputValidator.Validate(input, pattern));
        }

        [Fact]
        public void NamePatternTakesItsMaximumLengthBetweenStartAndEnd() {
            string pattern = InputValidator.NameStartPattern + "3" + InputValidator.NameEndPattern;
            // "Anna" has four letters and still passes with 3 as the length, so the number is not
            // a limit on all the characters.
            Assert.True(InputValidator.Validate("Anna", pattern));
            Assert.False(InputValidator.Validate("Annabel", pattern));
        }
    }
}

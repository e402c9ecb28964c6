/*
 * A SystranService is built from a key/value dictionary: a free port, one user demo:secret, two
 * language pairs, a profile list with a malformed middle entry and an en_fr word list. Each test
 * builds a Systran client through Create against that service. The tests check login, the pair and
 * profile lists, and translation. They also check how Error and ErrNo behave after a refused login
 * and after an unreachable URL.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using SystranServer;
using Xunit;

namespace Dranoto.DejaVuX2.MachineTranslation.Tests {
    /// <summary>Starts the Systran stand-in on a free loopback port for the tests, and stops it after.</summary>
    public sealed class SystranServiceFixture : IDisposable {
        public readonly SystranService Service;

        public SystranServiceFixture() {
            // Profile entries are separated by '|' and read as id:name:rest, so "bad" has no
            // colons and must be skipped. Word pairs use '=' and are separated by ';'.
            Service = new SystranService(new Dictionary<string, string> {
                { "port", FreePort().ToString() },
                { "users", "demo:secret" },
                { "lps", "en_fr,fr_en" },
                { "profiles", "1:General:x|bad|7:Legal:y" },
                { "words.en_fr", "hello=bonjour;world=monde" },
            });
            Service.Start();
        }

        public static int FreePort() {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public void Dispose() {
            Service.Stop();
        }
    }

    public class SystranTests : IClassFixture<SystranServiceFixture> {
        private readonly string url;

        public SystranTests(SystranServiceFixture fixture) {
            url = fixture.Service.Url;
        }

        /// <summary>
        /// The default password matches the "users" entry, so any other value gives a refused
        /// login.
        /// </summary>
        private ISystran Create(string password = "secret") {
            return new Systran { Url = url, Username = "demo", Password = password };
        }

        [Fact]
        public void IsServiceAvailableLogsIn() {
            Assert.True(Create().IsServiceAvailable());
        }

        [Fact]
        public void GetLanguagePairsSplitsTheServersList() {
            Assert.Equal(new[] { "en_fr", "fr_en" }, Create().GetLanguagePairs());
        }

        [Fact]
        public void GetProfilesTakesIdAndNameAndSkipsEntriesWithoutTwoColons() {
            Profile[] profiles = Create().GetProfiles();
            Assert.Equal(new[] { "1 General", "7 Legal" }, profiles.Select(p => p.id + " " + p.name));
        }

        [Fact]
        public void TranslatePollsUntilTheRequestIsDone() {
            ISystran systran = Create();
            // "Hello" becomes "Bonjour" with its capital kept, even though the word list holds
            // lowercase "hello". "big" has no entry and stays unchanged.
            Assert.Equal("Bonjour big monde", systran.Translate("en_fr", "Hello big world", "1"));
            Assert.Null(systran.Error);
        }

        [Fact]
        public void WrongCredentialsSetErrorAndErrNo() {
            ISystran systran = Create("wrong");
            Assert.False(systran.IsServiceAvailable());
            Assert.Empty(systran.GetLanguagePairs());
            Assert.Empty(systran.GetProfiles());
            Assert.Null(systran.Translate("en_fr", "hello", "1"));
            Assert.StartsWith("Authentication failed", systran.Error);
            // Every call fails, and afterwards ErrNo holds the service's ErrLogin code.
            Assert.Equal(SystranService.ErrLogin, systran.ErrNo);
        }

        [Fact]
        public void UnreachableUrlFailsAndClearsAnEarlierServiceError() {
            ISystran systran = Create("wrong");
            // Leaves the login error from the wrong password on the client before the URL changes.
            systran.GetProfiles();
            systran.Url = "http://localhost:" + SystranServiceFixture.FreePort() + "/";
            Assert.False(systran.IsServiceAvailable());
            Assert.Empty(systran.GetLanguagePairs());
            Assert.Null(systran.Error);
            // A failure to reach the server resets Error and ErrNo instead of keeping the earlier
            // service error.
            Assert.Equal(0, systran.ErrNo);
            Assert.Null(systran.Translate("en_fr", "hello", "1"));
        }
    }
}

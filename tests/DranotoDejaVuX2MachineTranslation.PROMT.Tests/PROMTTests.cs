/*
 * A TranslatorService runs on a free loopback port with the settings from its default path, and
 * each test points a fresh PROMT client at it through IPROMT. The tests check the listed
 * directions and the templates per direction. They check that an XLIFF translation keeps inline g
 * elements and that a service fault gives null. With an empty, null or unreachable URL, every
 * method must answer false, empty or null instead of throwing.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Dranoto.DejaVuX2.MachineTranslation;
using PROMTServer;
using Xunit;

namespace DranotoDejaVuX2MachineTranslation.PROMT.Tests
{
    /// <summary>Starts the stand-in PROMT service on a free loopback port for the tests, and stops it.</summary>
    public sealed class PromtServiceFixture : IDisposable
    {
        public readonly string Url;
        private readonly TranslatorService service;

        public PromtServiceFixture()
        {
            // The port is found before the service is built, because both the service and Url need
            // the number.
            int port = FreePort();
            service = new TranslatorService(port, Settings.Load(TranslatorService.DefaultSettingsPath));
            service.Start();
            Url = "http://localhost:" + port + "/";
        }

        /// <summary>
        /// Binding to port 0 makes the OS assign a free loopback port. Stopping the listener
        /// releases it so the service can bind it.
        /// </summary>
        public static int FreePort()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public void Dispose()
        {
            service.Dispose();
        }
    }

    public class PROMTTests : IClassFixture<PromtServiceFixture>
    {
        private readonly IPROMT promt;

        public PROMTTests(PromtServiceFixture fixture)
        {
            // xUnit makes a new test class instance per test but one fixture per class, so every
            // test gets its own client against the same running service.
            promt = new Dranoto.DejaVuX2.MachineTranslation.PROMT { Url = fixture.Url };
        }

        [Fact]
        public void IsServiceAvailable_ServiceAnswers_True()
        {
            Assert.True(promt.IsServiceAvailable());
        }

        [Fact]
        public void GetLanguageDirections_ListsTheServiceDirections()
        {
            Direction[] directions = promt.GetLanguageDirections();

            // The expected values come from the settings file at DefaultSettingsPath. Each
            // direction is compared as "id name", in order.
            Assert.Equal(new[] { "1 English-German", "2 English-French", "3 German-English" }, directions.Select(d => d.id + " " + d.name));
        }

        [Theory]
        [InlineData(1, new[] { "General", "Software" })]
        [InlineData(99, new string[0])]
        public void GetTemplates_GivesTheTemplatesOfTheDirection(int dirId, string[] expected)
        {
            // Direction 99 is not among the listed directions and must give an empty array rather
            // than null.
            Assert.Equal(expected, promt.GetTemplates(dirId));
        }

        [Fact]
        public void Translate_FillsTheTargetsOfTheXliff()
        {
            string xliff = "<xliff version=\"1.2\" xmlns=\"urn:oasis:names:tc:xliff:document:1.2\"><file><body>"
                + "<trans-unit id=\"1\"><source>Hello <g id=\"1\">world</g> again</source></trans-unit>"
                + "</body></file></xliff>";

            string translated = promt.Translate(1, "General", xliff);

            // The target follows the source directly. "Hello" and "world" are translated, the g
            // element keeps its id around "Welt", and "again" comes through unchanged.
            Assert.Contains("<source>Hello <g id=\"1\">world</g> again</source><target>Hallo <g id=\"1\">Welt</g> again</target>", translated);
        }

        [Fact]
        public void Translate_ServiceFault_GivesNull()
        {
            Assert.Null(promt.Translate(99, "General", "<xliff />"));
        }

        [Theory]
        [InlineData("")]
        [InlineData(null)]
        [InlineData("unreachable")]
        public void BadOrEmptyUrl_GivesFalseEmptyOrNull(string url)
        {
            // "unreachable" is a marker replaced by a loopback URL on a free port with no
            // listener. Empty and null URLs are passed as they are.
            IPROMT unreachable = new Dranoto.DejaVuX2.MachineTranslation.PROMT
            {
                Url = url == "unreachable" ? "http://localhost:" + PromtServiceFixture.FreePort() + "/" : url
            };

            Assert.False(unreachable.IsServiceAvailable());
            Assert.Empty(unreachable.GetLanguageDirections());
            Assert.Empty(unreachable.GetTemplates(1));
            Assert.Null(unreachable.Translate(1, "General", "<xliff />"));
        }
    }
}

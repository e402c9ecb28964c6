/*
 * Each test clicks Test in MainWindow and reads the message box that it shows. All tests in the
 * class share one server from ServerFixture. ClickTest sets MainWindow's private text boxes
 * through reflection and calls the Test button handler directly. A 100 ms timer then finds the
 * dialog that the handler opened, copies its text and closes it. The cases check HTTP with and
 * without a trailing slash, TCP with no port, an empty URL, refused credentials, a malformed URL
 * and a port with nothing behind it.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace CheckConnectivity.Tests {
    /// <summary>Starts the stand-in TM server once, with its remoting part on the default port 1846.</summary>
    public sealed class ServerFixture : IDisposable {
        public readonly TMServer.Server Server;

        public ServerFixture() {
            // Port 0 lets the server choose free ports. HttpUrl reads Server.Settings.HttpPort, so
            // it depends on that property holding the port actually in use, not the 0 passed here.
            Server = TMServer.Server.Start(TMServer.Settings.Load(new[] { "--HttpPort=0", "--SoapTcpPort=0" }));
        }

        public string HttpUrl {
            get { return "http://localhost:" + Server.Settings.HttpPort + "/TEAMserver"; }
        }

        public void Dispose() {
            Server.Stop();
        }
    }

    /// <summary>
    /// Drives MainWindow as a user does: the fields typed, Test clicked; the message box that it
    /// shows is read and closed from a timer.
    /// </summary>
    public class MainWindowTests : IClassFixture<ServerFixture> {
        private const string Responding = "TEAMserver is responding.";
        private readonly ServerFixture fixture;

        public MainWindowTests(ServerFixture fixture) {
            this.fixture = fixture;
        }

        /// <summary>
        /// Returns the message box text, or null if the handler opened no other form.
        /// </summary>
        private static string ClickTest(string url, string user, string password) {
            using (MainWindow window = new MainWindow())
            using (Timer timer = new Timer { Interval = 100 }) {
                Type type = typeof(MainWindow);
                BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
                ((TextBox)type.GetField("UrlText", flags).GetValue(window)).Text = url;
                ((TextBox)type.GetField("UserText", flags).GetValue(window)).Text = user;
                ((TextBox)type.GetField("PasswordText", flags).GetValue(window)).Text = password;
                string shown = null;
                timer.Tick += (s, e) => {
                    foreach (Form form in Application.OpenForms) {
                        // Skips the window under test and treats the first other open form as the
                        // message box. The return after Close handles one dialog per tick.
                        if (form != window) {
                            // Mono's message box keeps its text in this field.
                            shown = (string)form.GetType().GetField("msgbox_text", flags).GetValue(form);
                            form.Close();
                            return;
                        }
                    }
                };
                timer.Start();
                // Invoke blocks until the handler returns. A modal message box runs its own
                // message loop, and that loop fires the timer's Tick, so closing the form there is
                // what lets Invoke return.
                type.GetMethod("TestButton_Click", flags).Invoke(window, new object[] { window, EventArgs.Empty });
                return shown;
            }
        }

        [Theory]
        [InlineData("/")]
        [InlineData("")]
        public void HttpServerRespondsWithOrWithoutTrailingSlash(string slash) {
            Assert.Equal(Responding, ClickTest(fixture.HttpUrl + slash, "Admin", "admin"));
        }

        [Fact]
        public void TcpServerRespondsOnTheDefaultPort() {
            // The URL names no port, so this passes only if the client falls back to the port the
            // fixture's remoting part listens on.
            Assert.Equal(Responding, ClickTest("tcp://localhost", "Admin", "admin"));
        }

        [Fact]
        public void EmptyUrlDoesNothing() {
            // Null means the timer never saw a second form, so an empty URL shows no message at
            // all.
            Assert.Null(ClickTest("", "Admin", "admin"));
        }

        [Theory]
        [InlineData("http", "wrong", "The user name or password")]
        [InlineData("tcp", "wrong", "The user name or password")]
        [InlineData("http", "", "The proxy configuration information is invalid")]
        public void RefusedCredentialsShowTheErrorText(string scheme, string password, string expected) {
            // TCP cases rely on the default port, and HTTP cases always add the trailing slash.
            string url = scheme == "tcp" ? "tcp://localhost" : fixture.HttpUrl + "/";
            string shown = ClickTest(url, "Admin", password);
            Assert.Contains(expected, shown);
            // Contains only checks part of the error text, so this also makes sure a refusal is
            // not reported as success.
            Assert.NotEqual(Responding, shown);
        }

        [Fact]
        public void MalformedUrlShowsTheErrorText() {
            // A URL with a space and no scheme must surface the exception type's name in the shown
            // text.
            Assert.Contains("UriFormatException", ClickTest("localhost TEAMserver", "Admin", "admin"));
        }

        [Fact]
        public void StoppedServerShowsTheErrorText() {
            // FreePort returns a port that nothing listens on once it is released, so the request
            // fails. Only the word "Exception" is checked.
            string shown = ClickTest("http://localhost:" + TMServer.Server.FreePort() + "/TEAMserver/", "Admin", "admin");
            Assert.Contains("Exception", shown);
        }
    }
}

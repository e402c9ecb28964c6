/*
 * A Windows Forms dialog that checks whether a server answers. On Test, it turns the URL, user and
 * password fields into a ProxyConfiguration, creates a proxy through one shared TMServerEnabler
 * and asks whether that proxy is alive, reporting the result or any exception in a message box.
 * The constructor warns when the assembly lacks full trust.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Security.Permissions;

namespace CheckConnectivity
{
    public partial class MainWindow : Form
    {
        #region Private properties

        /// <summary>
        /// TMServerEnabler instance
        /// </summary>
        Dranoto.TMServer.Client.TMServerEnabler _tmse =
            new Dranoto.TMServer.Client.TMServerEnabler();

        /// <summary>
        /// Id returned by the most recent CreateProxy call; each successful Test click overwrites
        /// it.
        /// </summary>
        string _proxyId;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public MainWindow()
        {
            InitializeComponent();

            Assembly currentAssembly = Assembly.GetExecutingAssembly();
            // Only warns; the form still opens and runs without full trust.
            if (!currentAssembly.IsFullyTrusted)
            {
                MessageBox.Show("The application is not running under full trust.");
            }
        }

        #endregion

        #region Private methods

        private void MainWindow_Load(object sender, EventArgs e)
        {

        }

        private void TestButton_Click(object sender, EventArgs e)
        {
            // An empty URL makes the click do nothing, with no message.
            if (UrlText.Text.Length != 0)
            {
                // A malformed address is shown in a message box, like the other errors.
                Uri serviceUri;
                try
                {
                    serviceUri = new Uri(UrlText.Text);
                }
                catch (UriFormatException ex)
                {
                    MessageBox.Show(ex.ToString());
                    return;
                }
                Dranoto.TMServer.Client.ProxyConfiguration configuration =
                    new Dranoto.TMServer.Client.ProxyConfiguration();
                if (serviceUri.Scheme == "tcp") 
                {
                    configuration.DestinationUri = "tcp://" + serviceUri.Host + ":" +
                        (serviceUri.IsDefaultPort ? "1846" : serviceUri.Port.ToString()) +
                        (serviceUri.PathAndQuery == "/" ? "/TMServer" : serviceUri.PathAndQuery);
                }
                else
                {
                    if (UrlText.Text[UrlText.Text.Length-1] != '/')
                    {
                        configuration.DestinationUri = UrlText.Text + "/WebService/SoapService.ashx";
                        configuration.STRDestinationUri = UrlText.Text + "/WebService/TokenIssuer.ashx";
                    }
                    else
                    {
                        configuration.DestinationUri = UrlText.Text + "WebService/SoapService.ashx";
                        configuration.STRDestinationUri = UrlText.Text + "WebService/TokenIssuer.ashx";
                    }
                }

                configuration.STRUsername = UserText.Text;
                configuration.STRPassword = PasswordText.Text;
                configuration.EncryptSecureConversation = true;
                configuration.SignSecureConversation = true;
                // Limits the created proxy to the Test operation.
                configuration.AllowedOperations = Dranoto.TMServer.Client.ProxyOperations.Test;

                // Failures from either proxy creation or the liveness check end in the same catch
                // and are shown in full.
                try
                {
                    _proxyId = _tmse.CreateProxy(configuration);
                    if (_tmse.IsProxyAlive(_proxyId))
                    {
                        MessageBox.Show("TEAMserver is responding.");
                    }
                    else
                    {
                        MessageBox.Show("TEAMserver is not responding.");
                    }
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.ToString());
                }
            }
        }

        #endregion
    }
}

// Stands in for the TM server (TEAMserver): the stand-in's settings, from the appSettings of its
// App.config (TMServer.exe.config beside TMServer.exe, also when a test runs the server in its own
// process), each overridable on the command line as --Key=value (keys match without regard to case).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;

namespace TMServer
{
    public class Settings
    {
        /// <summary>The only address every listener of the stand-in binds to.</summary>
        public const string Host = "127.0.0.1";

        public const string UsersKey = "Users";
        public const string LanguagesKey = "Languages";
        public const string TerminologyAttributeTypesKey = "TerminologyAttributeTypes";
        public const string RemotingPortKey = "RemotingPort";
        public const string HttpPortKey = "HttpPort";
        public const string BasePathKey = "BasePath";
        public const string SoapTcpPortKey = "SoapTcpPort";
        public const string TokenLifetimeSecondsKey = "TokenLifetimeSeconds";

        private readonly Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        private Settings()
        {
        }

        /// <summary>The appSettings of TMServer.exe.config, then the --Key=value options of args.</summary>
        public static Settings Load(string[] args)
        {
            Settings settings = new Settings();
            KeyValueConfigurationCollection appSettings =
                ConfigurationManager.OpenExeConfiguration(typeof(Settings).Assembly.Location).AppSettings.Settings;
            foreach (string key in appSettings.AllKeys)
            {
                settings.Set(key, appSettings[key].Value);
            }
            foreach (string arg in args ?? new string[0])
            {
                int equals = arg.IndexOf('=');
                if (!arg.StartsWith("--", StringComparison.Ordinal) || equals < 3)
                {
                    throw new ArgumentException("Options take the form --Key=value: " + arg);
                }
                settings.Set(arg.Substring(2, equals - 2), arg.Substring(equals + 1));
            }
            return settings;
        }

        public void Set(string key, string value)
        {
            values[key] = value;
        }

        /// <summary>The raw value of a key, or null when it has none.</summary>
        public string Get(string key)
        {
            string value;
            return values.TryGetValue(key, out value) ? value : null;
        }

        public int GetInt(string key)
        {
            return int.Parse(Get(key), NumberStyles.Integer, CultureInfo.InvariantCulture);
        }

        public int RemotingPort { get { return GetInt(RemotingPortKey); } }
        public int HttpPort { get { return GetInt(HttpPortKey); } }
        public int SoapTcpPort { get { return GetInt(SoapTcpPortKey); } }
        public int TokenLifetimeSeconds { get { return GetInt(TokenLifetimeSecondsKey); } }

        /// <summary>The base path of the HTTP and soap.tcp services, with a leading and no trailing slash.</summary>
        public string BasePath { get { return "/" + (Get(BasePathKey) ?? "").Trim('/'); } }

        /// <summary>Language ids from the Languages key.</summary>
        public int[] Languages
        {
            get
            {
                List<int> ids = new List<int>();
                foreach (string id in Split(Get(LanguagesKey), ';'))
                {
                    ids.Add(int.Parse(id, NumberStyles.Integer, CultureInfo.InvariantCulture));
                }
                return ids.ToArray();
            }
        }

        /// <summary>True when the Users key holds this name (any case) with exactly this password.</summary>
        public bool CheckUser(string name, string password)
        {
            foreach (string user in Split(Get(UsersKey), ';'))
            {
                int colon = user.IndexOf(':');
                if (colon > 0
                    && string.Equals(user.Substring(0, colon), name, StringComparison.OrdinalIgnoreCase)
                    && user.Substring(colon + 1) == password)
                {
                    return true;
                }
            }
            return false;
        }

        internal static IEnumerable<string> Split(string text, char separator)
        {
            foreach (string part in (text ?? "").Split(separator))
            {
                if (part.Trim().Length > 0)
                {
                    yield return part.Trim();
                }
            }
        }
    }
}

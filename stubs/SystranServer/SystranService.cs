// Stand-in for the Systran SOAP 5.2 translation service: GetInfo (infotype "server" and
// "request") and Translate, over SOAP 1.1 on loopback, in the literal XML shape the plug-in's
// client sends and reads. It translates word by word through a small word list per language pair.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;

namespace SystranServer
{
    public class SystranService
    {
        public const string Namespace = "http://www.systransoft.com/soap/api/5.2";
        public const int ErrLogin = 1, ErrLanguagePair = 2;

        readonly Dictionary<string, string> users = new Dictionary<string, string>();
        readonly string lps;
        readonly string profiles;
        readonly Dictionary<string, Dictionary<string, string>> words = new Dictionary<string, Dictionary<string, string>>();
        // Finished translations by request id, handed out when the request is polled.
        readonly Dictionary<string, string> requests = new Dictionary<string, string>();
        readonly HttpListener listener = new HttpListener();
        int lastRequestId;

        public SystranService(IDictionary<string, string> settings)
        {
            Url = "http://localhost:" + int.Parse(settings["port"], CultureInfo.InvariantCulture) + "/";
            foreach (string user in Setting(settings, "users", "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int colon = user.IndexOf(':');
                users[colon < 0 ? user : user.Substring(0, colon)] = colon < 0 ? "" : user.Substring(colon + 1);
            }
            lps = Setting(settings, "lps", "");
            profiles = Setting(settings, "profiles", "");
            foreach (string lp in lps.Split(','))
            {
                var list = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                foreach (string pair in Setting(settings, "words." + lp, "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int eq = pair.IndexOf('=');
                    if (eq > 0)
                        list[pair.Substring(0, eq).Trim()] = pair.Substring(eq + 1).Trim();
                }
                words[lp] = list;
            }
        }

        public string Url { get; private set; }

        public void Start()
        {
            listener.Prefixes.Add(Url);
            listener.Prefixes.Add(Url.Replace("localhost", "127.0.0.1"));
            listener.Start();
            new Thread(Listen) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        static string Setting(IDictionary<string, string> settings, string key, string fallback)
        {
            string value;
            return settings.TryGetValue(key, out value) && value != null ? value : fallback;
        }

        void Listen()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Handle(context));
            }
        }

        void Handle(HttpListenerContext context)
        {
            string reply;
            try
            {
                var doc = new XmlDocument();
                doc.Load(context.Request.InputStream);
                XmlElement body = Children(doc.DocumentElement).First(e => e.LocalName == "Body");
                XmlElement call = Children(body).First();
                XmlElement request = Children(call).First(e => e.LocalName == "request");
                var options = new Dictionary<string, string>();
                XmlElement list = Child(request, "option");
                if (list != null)
                    foreach (XmlElement option in Children(list))
                        options[Text(option, "name") ?? ""] = Text(option, "value") ?? "";
                List<KeyValuePair<string, string>> answer;
                string infotype = Text(request, "infotype");
                string requestid = Text(request, "requestid");
                if (call.LocalName == "GetInfo" && infotype == "server")
                    answer = ServerInfo(options);
                else if (call.LocalName == "GetInfo" && infotype == "request")
                    answer = RequestStatus(requestid);
                else if (call.LocalName == "Translate")
                    answer = Translate(options, out requestid);
                else
                    throw new InvalidOperationException("Unknown operation " + call.LocalName + " " + infotype);
                reply = Envelope(w => Response(w, call.LocalName + "Response", infotype, requestid, answer));
            }
            catch (Exception e)
            {
                context.Response.StatusCode = 500;
                reply = Envelope(w =>
                {
                    w.WriteStartElement("s", "Fault", "http://schemas.xmlsoap.org/soap/envelope/");
                    w.WriteElementString("faultcode", "s:Client");
                    w.WriteElementString("faultstring", e.Message);
                    w.WriteEndElement();
                });
            }
            byte[] bytes = new UTF8Encoding(false).GetBytes(reply);
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        List<KeyValuePair<string, string>> ServerInfo(Dictionary<string, string> options)
        {
            if (!LoggedIn(options))
                return LoginError();
            return Answer("lps", lps, "profiles", profiles);
        }

        List<KeyValuePair<string, string>> Translate(Dictionary<string, string> options, out string requestid)
        {
            requestid = null;
            // A refused request is finished at once: status "100" with the error.
            if (!LoggedIn(options))
                return LoginError();
            string lp;
            Dictionary<string, string> list;
            if (!options.TryGetValue("lp", out lp) || !words.TryGetValue(lp, out list))
                return Answer("status", "100", "error", "Language pair not supported: " + lp, "errno", ErrLanguagePair.ToString(CultureInfo.InvariantCulture));
            string input;
            options.TryGetValue("input_text", out input);
            string output = Regex.Replace(input ?? "", @"\w+", m => Word(list, m.Value));
            lock (requests)
            {
                requestid = (++lastRequestId).ToString(CultureInfo.InvariantCulture);
                requests[requestid] = output;
            }
            // Queued: the output is handed out when the caller asks for the request's status.
            return Answer("requestid", requestid, "status", "10");
        }

        List<KeyValuePair<string, string>> RequestStatus(string requestid)
        {
            string output;
            lock (requests)
                output = requests[requestid];
            return Answer("status", "100", "output_text", output);
        }

        // Known words are translated, keeping a leading capital; unknown ones pass unchanged.
        static string Word(Dictionary<string, string> list, string word)
        {
            string translation;
            if (!list.TryGetValue(word, out translation) || translation.Length == 0)
                return word;
            return char.IsUpper(word[0]) ? char.ToUpperInvariant(translation[0]) + translation.Substring(1) : translation;
        }

        bool LoggedIn(Dictionary<string, string> options)
        {
            string user, password, expected;
            return options.TryGetValue("login.username", out user) && options.TryGetValue("login.password", out password)
                && users.TryGetValue(user, out expected) && expected == password;
        }

        static List<KeyValuePair<string, string>> LoginError()
        {
            return Answer("status", "100", "error", "Authentication failed: wrong user name or password", "errno", ErrLogin.ToString(CultureInfo.InvariantCulture));
        }

        static List<KeyValuePair<string, string>> Answer(params string[] namesAndValues)
        {
            var answer = new List<KeyValuePair<string, string>>();
            for (int i = 0; i < namesAndValues.Length; i += 2)
                answer.Add(new KeyValuePair<string, string>(namesAndValues[i], namesAndValues[i + 1]));
            return answer;
        }

        static void Response(XmlWriter w, string element, string infotype, string requestid, List<KeyValuePair<string, string>> options)
        {
            w.WriteStartElement(element, Namespace);
            w.WriteStartElement("response");
            if (infotype != null)
                w.WriteElementString("infotype", infotype);
            if (requestid != null)
                w.WriteElementString("requestid", requestid);
            w.WriteStartElement("option");
            foreach (var option in options)
            {
                w.WriteStartElement("Option");
                w.WriteElementString("name", option.Key);
                w.WriteElementString("value", option.Value);
                w.WriteEndElement();
            }
            w.WriteEndElement();
            w.WriteEndElement();
            w.WriteEndElement();
        }

        static string Envelope(Action<XmlWriter> writeBody)
        {
            var text = new StringWriter(CultureInfo.InvariantCulture);
            using (XmlWriter w = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                w.WriteStartElement("s", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/");
                w.WriteStartElement("s", "Body", "http://schemas.xmlsoap.org/soap/envelope/");
                writeBody(w);
                w.WriteEndElement();
                w.WriteEndElement();
            }
            return text.ToString();
        }

        static IEnumerable<XmlElement> Children(XmlElement parent)
        {
            return parent.ChildNodes.OfType<XmlElement>();
        }

        static XmlElement Child(XmlElement parent, string name)
        {
            return Children(parent).FirstOrDefault(e => e.LocalName == name);
        }

        static string Text(XmlElement parent, string name)
        {
            XmlElement child = Child(parent, name);
            return child == null ? null : child.InnerText;
        }
    }
}

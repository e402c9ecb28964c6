// Stand-in for the PROMT XLIFF translation web service: SOAP 1.1 over HTTP on loopback, answering
// Directions, Templates and TranslateFormattedText in the document/literal shape the plug-in's client uses.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace PROMTServer
{
    public class TranslatorService : IDisposable
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Svc = "http://Promt.Pits.Translator/Services/";
        private static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";
        private static readonly XNamespace Xsd = "http://www.w3.org/2001/XMLSchema";

        private readonly HttpListener listener = new HttpListener();
        private readonly Settings settings;
        private Thread thread;

        public static string DefaultSettingsPath
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PROMTServer.settings.xml"); }
        }

        public TranslatorService(int port, Settings settings)
        {
            this.settings = settings;
            listener.Prefixes.Add("http://localhost:" + port + "/");
        }

        public void Start()
        {
            listener.Start();
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                ThreadPool.QueueUserWorkItem(_ => Answer(context));
            }
        }

        private void Answer(HttpListenerContext context)
        {
            XElement reply;
            int status = 200;
            try
            {
                XElement request;
                using (Stream input = context.Request.InputStream)
                {
                    request = XDocument.Load(input).Root.Element(Soap + "Body").Elements().First();
                }
                reply = Dispatch(request);
            }
            catch (Exception e)
            {
                status = 500;
                reply = new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", e.Message));
            }
            XDocument envelope = new XDocument(new XElement(Soap + "Envelope",
                new XAttribute(XNamespace.Xmlns + "soap", Soap), new XAttribute(XNamespace.Xmlns + "xsi", Xsi), new XAttribute(XNamespace.Xmlns + "xsd", Xsd),
                new XElement(Soap + "Body", reply)));
            byte[] body = new UTF8Encoding(false).GetBytes(envelope.Declaration + envelope.ToString(SaveOptions.DisableFormatting));
            try
            {
                context.Response.StatusCode = status;
                context.Response.ContentType = "text/xml; charset=utf-8";
                context.Response.ContentLength64 = body.Length;
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
            catch (Exception)
            {
                // The caller has gone away; nothing to answer.
            }
        }

        private XElement Dispatch(XElement request)
        {
            if (request.Name.Namespace != Svc)
            {
                throw new InvalidOperationException("Unknown request " + request.Name);
            }
            switch (request.Name.LocalName)
            {
                case "Directions":
                    return Response("Directions", settings.Directions.Select(d => new XElement(Svc + "anyType", new XAttribute(Xsi + "type", "DictionaryEntry"),
                        new XElement(Svc + "Key", new XAttribute(Xsi + "type", "xsd:int"), d.Id),
                        new XElement(Svc + "Value", new XAttribute(Xsi + "type", "xsd:string"), d.Name))));
                case "Templates":
                    DirectionSettings direction = settings.Find((int)request.Element(Svc + "iDirID"));
                    return Response("Templates", direction == null ? null : direction.Templates.Select(t =>
                        new XElement(Svc + "anyType", new XAttribute(Xsi + "type", "xsd:string"), t)));
                case "TranslateFormattedText":
                    return Response("TranslateFormattedText", TranslateXliff((int)request.Element(Svc + "DirId"), (string)request.Element(Svc + "strText"), (string)request.Element(Svc + "FileType")));
                default:
                    throw new InvalidOperationException("Unknown operation " + request.Name.LocalName);
            }
        }

        private static XElement Response(string operation, object result)
        {
            return new XElement(Svc + (operation + "Response"), new XElement(Svc + (operation + "Result"), result));
        }

        /// <summary>Fills each trans-unit's target from its source, word by word through the direction's word list.</summary>
        private string TranslateXliff(int dirId, string text, string fileType)
        {
            DirectionSettings direction = settings.Find(dirId);
            if (direction == null)
            {
                throw new ArgumentException("Unknown direction " + dirId);
            }
            if (fileType != "text/xliff")
            {
                throw new ArgumentException("Unsupported file type " + fileType);
            }
            XmlDocument document = new XmlDocument { PreserveWhitespace = true };
            document.LoadXml(text);
            foreach (XmlElement unit in document.GetElementsByTagName("*").OfType<XmlElement>().Where(e => e.LocalName == "trans-unit").ToList())
            {
                XmlElement source = unit.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == "source");
                if (source == null)
                {
                    continue;
                }
                XmlElement target = unit.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == "target");
                if (target == null)
                {
                    target = document.CreateElement(source.Prefix, "target", source.NamespaceURI);
                    unit.InsertAfter(target, source);
                }
                target.InnerXml = source.InnerXml;
                foreach (XmlText textNode in target.SelectNodes(".//text()").OfType<XmlText>().ToList())
                {
                    textNode.Value = TranslateWords(direction, textNode.Value);
                }
            }
            return document.OuterXml;
        }

        /// <summary>
        /// Unlike the real translation service, which translates whole text, this only replaces
        /// each run of word characters that the direction's word list holds (looked up ignoring
        /// case) and leaves every other word as it is; when the source word starts with an
        /// upper-case letter, the replacement's first letter is made upper-case.
        /// </summary>
        private static string TranslateWords(DirectionSettings direction, string text)
        {
            return Regex.Replace(text, @"\w+", m =>
            {
                string word;
                if (!direction.Words.TryGetValue(m.Value, out word))
                {
                    return m.Value;
                }
                return char.IsUpper(m.Value[0]) && word.Length > 0 ? char.ToUpper(word[0]) + word.Substring(1) : word;
            });
        }
    }
}

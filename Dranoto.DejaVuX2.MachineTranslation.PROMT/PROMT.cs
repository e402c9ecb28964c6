/*
 * Wraps the PROMT XLIFF SOAP service for COM callers. Each call builds a fresh client with a basic
 * HTTP binding to the current Url, so Url must be set before any other member is used. The
 * Directions reply drives both the availability check and the direction list. Templates are
 * fetched per direction id, and Translate sends XLIFF text. Each method catches every exception
 * and turns it into false, an empty array or null.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Dranoto.DejaVuX2.MachineTranslation.PROMTWebService;

namespace Dranoto.DejaVuX2.MachineTranslation
{
    [Guid("D6F88E95-8A27-4ae6-B6DE-0542A0FC7039")]
	[ProgIdAttribute("Dranoto_DejaVuX2_MachineTranslation_PROMT.PROMT")]
	[ComVisible(true), ClassInterface(ClassInterfaceType.None)]
    public class PROMT : IPROMT
    {
        private string url;

        public string Url { get => url; set => url = value; }

        public bool IsServiceAvailable()
        {
            try
            {
                PTSXLIFFTranslatorSoapClient client = new PTSXLIFFTranslatorSoapClient(new System.ServiceModel.BasicHttpBinding(), new System.ServiceModel.EndpointAddress(url));
                object[] dirsReturned = client.Directions();
                // The service counts as available only if it returns at least one direction. An
                // empty reply is treated the same as an exception.
                if (dirsReturned.Length > 0)
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }

            return false;
        }

        public Direction[] GetLanguageDirections()
        {
            List<Direction> dirs = new List<Direction>();
            try
            {
                PTSXLIFFTranslatorSoapClient client = new PTSXLIFFTranslatorSoapClient(new System.ServiceModel.BasicHttpBinding(), new System.ServiceModel.EndpointAddress(url));
                object[] dirsReturned = client.Directions();
                if (dirsReturned.Length > 0)
                {
                    foreach(object dirObj in dirsReturned)
                    {
                        // Only entries whose runtime type is the proxy's DictionaryEntry are kept.
                        // Other objects are skipped, so three returned objects with two entries
                        // yield two directions, or none at all.
                        if (dirObj.GetType().FullName == "Dranoto.DejaVuX2.MachineTranslation.PROMTWebService.DictionaryEntry")
                        {
                            DictionaryEntry dirEntry = (DictionaryEntry)dirObj;
                            // A key that cannot convert to int throws, and the catch then discards
                            // every direction gathered so far.
                            int dirId = System.Convert.ToInt32(dirEntry.Key);
                            string dirName = System.Convert.ToString(dirEntry.Value);
                            dirs.Add(new Direction(dirId, dirName));
                        }
                        
                    }
                    return dirs.ToArray();
                }
            }
            catch
            {
                return new Direction[0];
            }

            return new Direction[0];
        }

        public string[] GetTemplates(int dirId)
        {
            List<string> templateList = new List<string>();
            try
            {
                PTSXLIFFTranslatorSoapClient client = new PTSXLIFFTranslatorSoapClient(new System.ServiceModel.BasicHttpBinding(), new System.ServiceModel.EndpointAddress(url));
                object[] templates = client.Templates(dirId);
                if (templates.Length > 0)
                {
                    foreach(object template in templates)
                    {
                        // Templates are kept as their ToString text, in reply order.
                        templateList.Add(template.ToString());
                    }
                    return templateList.ToArray();
                }
            }
            catch
            {
                return new string[0];
            }

            return new string[0];
        }

        public string Translate(int dirId, string tplId, string text)
        {
            try
            {
                PTSXLIFFTranslatorSoapClient client = new PTSXLIFFTranslatorSoapClient(new System.ServiceModel.BasicHttpBinding(), new System.ServiceModel.EndpointAddress(url));
                // The file type is fixed to XLIFF, so the text must already be XLIFF.
                return client.TranslateFormattedText(dirId, tplId, text, "text/xliff");
            }
            catch
            {
                // Null, rather than an empty string, signals failure to the caller.
                return null;
            }
        }
    }
}

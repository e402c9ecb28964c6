/*
 * Implements the COM-visible translator on top of a SOAP web service. Callers set Url, Username
 * and Password first, because every call builds a new client from url and sends the login as
 * name/value options. Each call clears error and errno, sends its request, and collects the
 * reply's options into a dictionary. When an "error" option is present, the call copies it and the
 * parsed "errno" into the shared fields and returns false, an empty array or null. Any exception
 * is caught and gives the same empty result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Runtime.InteropServices;
using System.Threading;

namespace Dranoto.DejaVuX2.MachineTranslation
{
    /// <summary>
    /// Holds one profile as an id and a display name, each marshalled as a BSTR so COM callers
    /// receive plain strings; GetProfiles fills it from the server's profile list.
    /// </summary>
    [ComVisible(true)]
    [Guid("4CD31AB4-9F42-4DC0-9833-472BEC804F78")]
    public struct Profile
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string id;
        [MarshalAs(UnmanagedType.BStr)]
        public string name;

        public Profile(string id, string name)
        {
            this.id = id;
            this.name = name;
        }
    }

    [ComVisible(true)]
    [Guid("608E8BFF-9A4A-4BBC-BF21-A333570F7B35")]
    [ProgId("Dranoto_DejaVuX2_MachineTranslation_Systran.Systran")]
    [ClassInterface(ClassInterfaceType.None)]
    public class Systran : ISystran
    {
        /// <summary>
        /// Replaced on every public call; only Translate reuses one client, for its first request
        /// and for all of its status polls.
        /// </summary>
        SystranWebService.SystranTranslationWebServiceClient wsc;

        string url;
        string username;
        string password;
        /// <summary>
        /// Last error text and code reported by the service. Both are reset to null and 0 at the
        /// start of each call, so they describe only the most recent call.
        /// </summary>
        string error;
        int errno;
        
        public string Url
        {
            get { return url; }
            set { url = value; }
        }

        public string Username
        {
            get { return username; }
            set { username = value; }
        }

        public string Password
        {
            get { return password; }
            set { password = value; }
        }

        public string Error
        {
            get { return error; }
        }

        public int ErrNo
        {
            get { return errno; }
        }

        /// <summary>
        /// Returns true when a server-info request comes back without an "error" option. A
        /// transport or SOAP exception also returns false but leaves Error null, unlike an error
        /// the service reports.
        /// </summary>
        public bool IsServiceAvailable()
        {
			var ri = new SystranWebService.RequestInfo() {
				option = new SystranWebService.Option[] {
					new SystranWebService.Option() { name = "login.username", value = username },
					new SystranWebService.Option() { name = "login.password", value = password },
				},
				infotype = "server",
			};
			try
			{
				error = null;
				errno = 0;
				wsc = new SystranWebService.SystranTranslationWebServiceClient(new BasicHttpBinding(), new EndpointAddress(url));
				var result = wsc.GetInfo(ri);
				var options = new Dictionary<string, string>();
				// If the reply repeats an option name, the later value overwrites the earlier one.
				foreach (SystranWebService.Option o in result.option)
					options[o.name] = o.value;
				if (options.ContainsKey("error"))
				{
					error = options["error"];
					// Expects an "errno" option alongside every "error"; if it is absent or not an
					// integer, the exception goes to the catch while error keeps the text already
					// stored.
					errno = int.Parse(options["errno"]);
					return false;
				}
				else
					return true;
			}
			catch (Exception)
			{
				return false;
			}
        }

        /// <summary>
        /// Sends the same server-info request as IsServiceAvailable and splits its "lps" option on
        /// commas, so "a,b" gives two pairs. If "lps" is missing, KeyNotFoundException goes to the
        /// catch and the result is an empty array.
        /// </summary>
        public string[] GetLanguagePairs()
        {
			var ri = new SystranWebService.RequestInfo() {
				option = new SystranWebService.Option[] {
					new SystranWebService.Option() { name = "login.username", value = username },
					new SystranWebService.Option() { name = "login.password", value = password },
				},
				infotype = "server",
			};
			try
			{
				error = null;
				errno = 0;
				wsc = new SystranWebService.SystranTranslationWebServiceClient(new BasicHttpBinding(), new EndpointAddress(url));
				var result = wsc.GetInfo(ri);
				var options = new Dictionary<string, string>();
				foreach (SystranWebService.Option o in result.option)
					options[o.name] = o.value;
				if (options.ContainsKey("error"))
				{
					error = options["error"];
					errno = int.Parse(options["errno"]);
					return new string[0];
				}
				else
					return options["lps"].Split(',');
			}
			catch (Exception)
			{
				return new string[0];
			}
        }

        public Profile[] GetProfiles()
        {
            var result = new List<Profile>();
			var ri = new SystranWebService.RequestInfo() {
				option = new SystranWebService.Option[] {
					new SystranWebService.Option() { name = "login.username", value = username },
					new SystranWebService.Option() { name = "login.password", value = password },
				},
				infotype = "server",
			};
			try
			{
				error = null;
				errno = 0;
				wsc = new SystranWebService.SystranTranslationWebServiceClient(new BasicHttpBinding(), new EndpointAddress(url));
				var results = wsc.GetInfo(ri);
				var options = new Dictionary<string, string>();
				foreach (SystranWebService.Option o in results.option)
					options[o.name] = o.value;
				if (options.ContainsKey("error"))
				{
					error = options["error"];
					errno = int.Parse(options["errno"]);
					return new Profile[0];
				}

				// Entries are separated by '|' and read as id:name:rest. For "x:Name:y|bad", the
				// first entry gives pos 1 and pos2 6, so the result is Profile("x", "Name"). "bad"
				// has fewer than two colons and is skipped, and any text after the second colon is
				// dropped.
				string[] profiles = options["profiles"].Split('|');
				foreach (string profile in profiles)
				{
					int pos = profile.IndexOf(':');
					if (pos >= 0)
					{
						int pos2 = profile.IndexOf(':', pos + 1);
						if (pos2 >= 0)
							result.Add(new Profile(profile.Substring(0, pos), profile.Substring(pos + 1, pos2 - (pos + 1))));
					}
				}
				return result.ToArray();
			}
			catch (Exception)
			{
				return new Profile[0];
			}
        }

        /// <summary>
        /// Sends the text under the given language pair and profile as a string with source format
        /// text/html, waits until the request completes, and returns the "output_text" option. It
        /// returns null on a reported error or any exception.
        /// </summary>
        public string Translate(string lp, string text, string profile)
        {
			var r = new SystranWebService.Request() {
				option = new SystranWebService.Option[] {
					new SystranWebService.Option() { name = "login.username", value = username },
					new SystranWebService.Option() { name = "login.password", value = password },
					new SystranWebService.Option() { name = "lp", value = lp },
					new SystranWebService.Option() { name = "input_text", value = text },
					new SystranWebService.Option() { name = "translate_source", value = "string" },
					new SystranWebService.Option() { name = "source_format", value = "text/html" },
					new SystranWebService.Option() { name = "profile", value = profile },
				}
			};
			try
			{
				error = null;
				errno = 0;
				BasicHttpBinding bb = new BasicHttpBinding();
				// Raises the string content quota to 65536 characters, above the binding default
				// of 8192, so longer translated text can be read; the other calls keep the
				// defaults.
				bb.ReaderQuotas.MaxStringContentLength = 65536;
				wsc = new SystranWebService.SystranTranslationWebServiceClient(bb, new EndpointAddress(url));
				var resp = wsc.Translate(r);

				string status = null;
				string requestid = null;
				bool failed = false;
				// The first reply supplies the request id that every later poll refers to.
				foreach (var o in resp.option)
				{
					if (o.name == "status")
						status = o.value;
					else if (o.name == "requestid")
						requestid = o.value;
					else if (o.name == "error")
						failed = true;
				}
				// Polls every two seconds on the calling thread until status is exactly "100" or
				// the service reports an error. If the first reply already has either, no poll is
				// sent. Each poll carries only the request id, without login options.
				while ((status == null || status != "100") && !failed)
				{
					Thread.Sleep(TimeSpan.FromSeconds(2));

					var ri = new SystranWebService.RequestInfo()
					{
						option = new SystranWebService.Option[0],
						infotype = "request",
						requestid = requestid,
					};
					// A poll reply without a status option keeps the last status seen, and an
					// exception from a poll returns null through the catch.
					resp = wsc.GetInfo(ri);
					foreach (var o in resp.option)
					{
						if (o.name == "status")
							status = o.value;
						else if (o.name == "error")
							failed = true;
					}
				}

				// Reads the last reply received: the Translate response if no poll ran, otherwise
				// the final poll's reply. A reply with no "output_text" throws
				// KeyNotFoundException, and the catch returns null.
				var options = new Dictionary<string, string>();
				foreach (SystranWebService.Option o in resp.option)
					options[o.name] = o.value;
				if (options.ContainsKey("error"))
				{
					error = options["error"];
					errno = int.Parse(options["errno"]);
					return null;
				}
				return options["output_text"];
			}
			catch (Exception)
			{
				return null;
			}
        }
    }
}
